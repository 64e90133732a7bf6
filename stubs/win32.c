/*
 * Stand-in for the Windows DLLs (user32, kernel32, shfolder) that the modules call through
 * Declare statements. It is not Windows: it holds only the calls the modules make, on a plain
 * text desktop of windows and list views read once from the file named by STUB_DESKTOP.
 *
 * Desktop file: one window a line, fields split by tabs:
 *   handle  parent  process-id  class  text  [row  row ...]
 * parent is 0 for a top-level window; each row of a list view holds its columns split by '|'.
 * Blank lines and lines starting with '#' are skipped.
 *
 * Each process of the desktop has its own address space: VirtualAllocEx hands out blocks at
 * addresses that fit in 32 bits, and Read/WriteProcessMemory copy between it and the caller.
 *
 * Built by stubs/run.sh into stubs/bin/libwin32stub.so, with the names Mono probes for
 * (libuser32.so, libUSER32.so, libkernel32.so, libshfolder.so) as links to it.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_TEXT 256
#define WM_GETTEXT 0x000D
#define LVM_GETITEMCOUNT 0x1004
#define LVM_GETNEXTITEM 0x100C
#define LVM_SETITEMSTATE 0x102B
#define LVM_GETITEMTEXTA 0x102D
#define LVIS_SELECTED 0x2
#define CSIDL_WINDOWS 0x24
#define E_FAIL ((int)0x80004005)

typedef struct {
    int mask, iItem, iSubItem, state, stateMask, pszText, cchTextMax, iImage, lParam, iIndent;
} LVITEMA;

typedef struct {
    char *columns[8];
    int ncolumns;
    int state;
} Row;

typedef struct {
    int hwnd, parent, pid;
    char cls[MAX_TEXT], text[MAX_TEXT];
    Row *rows;
    int nrows;
} Window;

typedef struct Block {
    int pid;
    uint32_t addr, size;
    unsigned char *data;
    struct Block *next;
} Block;

static Window *windows;
static int nwindows, loaded;
static Block *blocks;
static uint32_t next_addr = 0x10000;
static int handles[64]; /* process handle (index + 1) * 4 -> process id, 0 when free */

static void copy_field(char *dst, const char *src)
{
    snprintf(dst, MAX_TEXT, "%s", src ? src : "");
}

static void load_desktop(void)
{
    const char *path = getenv("STUB_DESKTOP");
    char line[4096];
    FILE *f;

    loaded = 1;
    if (!path || !(f = fopen(path, "r")))
        return;
    while (fgets(line, sizeof line, f)) {
        char *fields[64], *p = line;
        int n = 0;
        Window *w;

        line[strcspn(line, "\r\n")] = 0;
        if (!line[0] || line[0] == '#')
            continue;
        while (n < 64) {
            fields[n++] = p;
            if (!(p = strchr(p, '\t')))
                break;
            *p++ = 0;
        }
        if (n < 4)
            continue;
        windows = realloc(windows, (nwindows + 1) * sizeof *windows);
        w = &windows[nwindows++];
        memset(w, 0, sizeof *w);
        w->hwnd = atoi(fields[0]);
        w->parent = atoi(fields[1]);
        w->pid = atoi(fields[2]);
        copy_field(w->cls, fields[3]);
        copy_field(w->text, n > 4 ? fields[4] : "");
        if (n > 5) {
            w->nrows = n - 5;
            w->rows = calloc(w->nrows, sizeof *w->rows);
        }
        for (int r = 0; r < w->nrows; r++) {
            char *col = fields[5 + r], *bar;
            Row *row = &w->rows[r];
            do {
                if ((bar = strchr(col, '|')))
                    *bar = 0;
                row->columns[row->ncolumns++] = strdup(col);
                col = bar + 1;
            } while (bar && row->ncolumns < 8);
        }
    }
    fclose(f);
}

static void ensure_loaded(void)
{
    if (!loaded)
        load_desktop();
}

static Window *find_window(int hwnd)
{
    ensure_loaded();
    for (int i = 0; i < nwindows; i++)
        if (hwnd && windows[i].hwnd == hwnd)
            return &windows[i];
    return NULL;
}

/* Copies text into buf, at most size less one characters and a NUL; returns the length copied. */
static int copy_text(char *buf, int size, const char *text)
{
    int len = (int)strlen(text);
    if (!buf || size <= 0)
        return 0;
    if (len > size - 1)
        len = size - 1;
    memcpy(buf, text, len);
    buf[len] = 0;
    return len;
}

static int process_of_handle(int hProcess)
{
    int i = hProcess / 4 - 1;
    return hProcess % 4 == 0 && i >= 0 && i < 64 ? handles[i] : 0;
}

/* The bytes at addr..addr+size in the process, or NULL when no block of its own holds them all. */
static unsigned char *process_memory(int pid, uint32_t addr, uint32_t size)
{
    for (Block *b = blocks; b; b = b->next)
        if (pid && b->pid == pid && addr >= b->addr && (uint64_t)addr + size <= (uint64_t)b->addr + b->size)
            return b->data + (addr - b->addr);
    return NULL;
}

/* ---- user32 ---- */

typedef int (*EnumProc)(int hwnd, int lParam);

int EnumWindows(EnumProc callback, int lParam)
{
    ensure_loaded();
    for (int i = 0; i < nwindows; i++)
        if (windows[i].parent == 0 && !callback(windows[i].hwnd, lParam))
            return 0;
    return 1;
}

static int enum_children(int parent, EnumProc callback, int lParam)
{
    for (int i = 0; i < nwindows; i++)
        if (windows[i].parent == parent) {
            if (!callback(windows[i].hwnd, lParam) || !enum_children(windows[i].hwnd, callback, lParam))
                return 0;
        }
    return 1;
}

int EnumChildWindows(int hWndParent, EnumProc callback, int lParam)
{
    if (hWndParent == 0)
        return EnumWindows(callback, lParam);
    ensure_loaded();
    return enum_children(hWndParent, callback, lParam);
}

int GetClassNameA(int hwnd, char *buf, int size)
{
    Window *w = find_window(hwnd);
    return w ? copy_text(buf, size, w->cls) : 0;
}

int GetWindowTextA(int hwnd, char *buf, int size)
{
    Window *w = find_window(hwnd);
    return copy_text(buf, size, w ? w->text : "");
}

int FindWindow(const char *cls, const char *title)
{
    ensure_loaded();
    for (int i = 0; i < nwindows; i++)
        if (windows[i].parent == 0 && (!cls || !strcasecmp(cls, windows[i].cls)) &&
            (!title || !strcasecmp(title, windows[i].text)))
            return windows[i].hwnd;
    return 0;
}

int GetWindowThreadProcessId(int hwnd, int *pid)
{
    Window *w = find_window(hwnd);
    if (!w)
        return 0;
    if (pid)
        *pid = w->pid;
    return w->pid;
}

int SendMessageA(int hwnd, int msg, int wParam, intptr_t lParam)
{
    Window *w = find_window(hwnd);
    LVITEMA *item;

    if (!w)
        return 0;
    switch (msg) {
    case WM_GETTEXT:
        return copy_text((char *)lParam, wParam, w->text);
    case LVM_GETITEMCOUNT:
        return w->nrows;
    case LVM_GETNEXTITEM:
        for (int r = wParam < 0 ? 0 : wParam + 1; r < w->nrows; r++)
            if ((w->rows[r].state & (int)lParam) == (int)lParam)
                return r;
        return -1;
    case LVM_GETITEMTEXTA:
    case LVM_SETITEMSTATE:
        /* lParam is the address of an LVITEMA in the list's own process. */
        item = (LVITEMA *)process_memory(w->pid, (uint32_t)lParam, sizeof(LVITEMA));
        if (!item || wParam < 0 || wParam >= w->nrows)
            return 0;
        if (msg == LVM_GETITEMTEXTA) {
            Row *row = &w->rows[wParam];
            const char *text = item->iSubItem >= 0 && item->iSubItem < row->ncolumns ? row->columns[item->iSubItem] : "";
            char *dst = (char *)process_memory(w->pid, (uint32_t)item->pszText, item->cchTextMax);
            return dst ? copy_text(dst, item->cchTextMax, text) : 0;
        }
        /* A nick list is single-select: selecting a row clears the others. */
        if (item->state & item->stateMask & LVIS_SELECTED)
            for (int r = 0; r < w->nrows; r++)
                w->rows[r].state &= ~LVIS_SELECTED;
        w->rows[wParam].state = (w->rows[wParam].state & ~item->stateMask) | (item->state & item->stateMask);
        return 1;
    }
    return 0;
}

/* ---- kernel32 ---- */

int OpenProcess(int access, int inherit, int pid)
{
    int held = 0;

    ensure_loaded();
    for (int i = 0; i < nwindows; i++)
        held |= pid && windows[i].pid == pid;
    for (int h = 0; held && h < 64; h++)
        if (!handles[h]) {
            handles[h] = pid;
            return (h + 1) * 4;
        }
    return 0;
}

int CloseHandle(int hObject)
{
    if (!process_of_handle(hObject))
        return 0;
    handles[hObject / 4 - 1] = 0;
    return 1;
}

int VirtualAllocEx(int hProcess, int lpAddress, int size, int allocationType, int protect)
{
    int pid = process_of_handle(hProcess);
    Block *b;

    if (!pid || size <= 0)
        return 0;
    b = calloc(1, sizeof *b);
    b->pid = pid;
    b->addr = next_addr;
    b->size = (uint32_t)size;
    b->data = calloc(1, size);
    b->next = blocks;
    blocks = b;
    next_addr += ((uint32_t)size + 0xFFFF) & ~0xFFFFu;
    return (int)b->addr;
}

int VirtualFreeEx(int hProcess, int lpAddress, int size, int freeType)
{
    int pid = process_of_handle(hProcess);

    for (Block **p = &blocks; *p; p = &(*p)->next)
        if (pid && (*p)->pid == pid && (*p)->addr == (uint32_t)lpAddress) {
            Block *b = *p;
            *p = b->next;
            free(b->data);
            free(b);
            return 1;
        }
    return 0;
}

/* The bytes that a Read/WriteProcessMemory call names, with its count filled in, or NULL. */
static unsigned char *call_memory(intptr_t hProcess, intptr_t address, int size, int *done)
{
    unsigned char *mem = size < 0 ? NULL : process_memory(process_of_handle((int)hProcess), (uint32_t)address, (uint32_t)size);
    if (mem && done)
        *done = size;
    return mem;
}

int ReadProcessMemory(intptr_t hProcess, intptr_t address, void *buffer, int size, int *done)
{
    unsigned char *src = call_memory(hProcess, address, size, done);
    if (src)
        memcpy(buffer, src, size);
    return src != NULL;
}

int WriteProcessMemory(intptr_t hProcess, intptr_t address, const void *buffer, int size, int *done)
{
    unsigned char *dst = call_memory(hProcess, address, size, done);
    if (dst)
        memcpy(dst, buffer, size);
    return dst != NULL;
}

/* ---- shfolder ---- */

int SHGetFolderPathA(int hwndOwner, int folder, int hToken, int flags, char *path)
{
    const char *windir = getenv("WINDIR");
    if (path)
        path[0] = 0;
    if ((folder & 0xFF) != CSIDL_WINDOWS || !windir)
        return E_FAIL;
    copy_text(path, 260, windir);
    return 0;
}
