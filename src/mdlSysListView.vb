Imports System.Text

Module mdlSysListView

#Region "Declarations"
    Private Const StringBufferLength As Integer = 255
    Private Const LVM_FIRST As Integer = &H1000
    Private Const LVM_GETITEMCOUNT As Integer = LVM_FIRST + 4
    Private Const LVM_GETNEXTITEM As Integer = LVM_FIRST + 12
    Private Const LVM_SETITEMSTATE As Integer = LVM_FIRST + 43
    Private Const LVM_FINDITEM As Integer = LVM_FIRST + 13
    Private Const LVM_SETITEMPOSITION As Integer = LVM_FIRST + 15
    Private Const LVM_GETITEMPOSITION As Integer = LVM_FIRST + 16
    Private Const LVM_GETITEMTEXT As Integer = LVM_FIRST + 45
    Private Const LVM_SORTITEMS As Integer = LVM_FIRST + 48
    Private Const LVM_GETSELECTEDCOUNT As Integer = LVM_FIRST + 50
    Private Const LVM_GETITEM As Integer = LVM_FIRST + 75
    Private Const LVNI_SELECTED As Integer = &H2
    Private Const LVFI_PARAM As Integer = &H1
    Private Const LVIF_TEXT As Integer = 1
    Private Const LVM_FINDITEMW As Integer = &H1013
    Private Const LVIS_SELECTED As Integer = &H2
    Private Const LVIF_STATE As Integer = &H8
    Private Const PROCESS_VM_OPERATION As Short = 8
    Private Const PROCESS_VM_READ As Short = 16
    Private Const PROCESS_VM_WRITE As Short = 32
    Private Const MEM_COMMIT As Short = &H1000
    Private Const PAGE_READWRITE As Short = &H4
    Private Const MEM_RELEASE As Integer = &H8000
    Private Const MEM_RESERVE As Short = &H2000

#End Region

#Region "Structures"
    Structure LV_ITEMA
        Dim mask As Integer
        Dim iItem As Integer
        Dim iSubItem As Integer
        Dim state As Integer
        Dim stateMask As Integer
        Dim pszText As Integer
        Dim cchTextMax As Integer
        Dim iImage As Integer
        Dim lParam As Integer
        Dim iIndent As Integer
    End Structure

#End Region

#Region "External Functions"
    Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Declare Function VirtualAllocEx Lib "kernel32" (ByVal hProcess As Integer, ByVal lpAddress As Integer,
ByVal dwSize As Integer, ByVal flAllocationType As Integer,
ByVal flProtect As Integer) As Integer
    Declare Function VirtualFreeEx Lib "kernel32" (ByVal hProcess As Integer, ByVal lpAddress As Integer,
ByVal dwSize As Integer, ByVal dwFreeType As Integer) As Integer
    Declare Function WriteProcessMemory Lib "kernel32" (ByVal hProcess As IntPtr, ByVal lpBaseAddress As IntPtr, ByRef lpBuffer As LV_ITEMA, ByVal nSize As Integer, ByRef lpNumberOfBytesWritten As Integer) As Integer
    Declare Function ReadProcessMemory Lib "kernel32" (ByVal hProcess As IntPtr, ByVal lpBaseAddress As IntPtr, ByRef lpBuffer As LV_ITEMA, ByVal nSize As Integer, ByRef lpNumberOfBytesWritten As Integer) As Integer
    Declare Function ReadProcessMemory Lib "kernel32" (ByVal hProcess As IntPtr, ByVal lpBaseAddress As IntPtr, ByRef lpBuffer As Byte, ByVal nSize As Integer, ByRef lpNumberOfBytesWritten As Integer) As Integer
    Declare Function ReadProcessMemory Lib "kernel32" (ByVal hProcess As IntPtr, ByVal lpBaseAddress As IntPtr, ByRef lpBuffer As System.Text.StringBuilder, ByVal nSize As Integer, ByRef lpNumberOfBytesWritten As Integer) As Integer

    Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcId As Integer) As Integer
    Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
#End Region

    ''' <summary>
    ''' Looks through every row of the list view for Item, ignoring case and allowing a leading "@".
    ''' On a match it sets ItemIndex and returns True; otherwise ItemIndex is left unchanged and the
    ''' result is False.
    ''' </summary>
    Function SLVItemIndex(ByVal lstviewhwnd As Integer, ByVal Item As String, ByRef ItemIndex As Integer) As Boolean
        Dim i As Short
        Dim lvi As LV_ITEMA
        Dim cnt As Integer, pid As Integer, ph As Integer, rString As String = String.Empty, textBytes() As Byte
        cnt = SendMessage(lstviewhwnd, LVM_GETITEMCOUNT, 0, 0)
        ' The array holds 256 bytes (0 to 255), but only 255 are read into it, so the last byte
        ' stays zero and the scan below always stops.
        ReDim textBytes(StringBufferLength)
        GetWindowThreadProcessId(lstviewhwnd, pid)
        ' Rights 8 + 16 + 32 = 56 cover VirtualAllocEx, ReadProcessMemory and WriteProcessMemory
        ' in the list view's process.
        ph = OpenProcess(PROCESS_VM_OPERATION + PROCESS_VM_READ + PROCESS_VM_WRITE, 0, pid)
        ' The list view writes the row text through pszText, so this buffer must live in the list
        ' view's own process. An address in this process would mean nothing there.
        Dim rbuf As Integer = VirtualAllocEx(ph, 0, StringBufferLength, MEM_COMMIT, PAGE_READWRITE)

        lvi.mask = LVIF_TEXT
        lvi.iSubItem = 2
        lvi.pszText = rbuf
        lvi.cchTextMax = StringBufferLength

        ' The item structure must also be in that process, because the message passes lp as its
        ' address. Len(lvi) is 10 Integers × 4 = 40 bytes.
        Dim lp As Integer = VirtualAllocEx(ph, 0, Len(lvi), MEM_COMMIT, PAGE_READWRITE)
        ' This is written once before the loop, since every row reuses the same structure and text
        ' buffer.
        WriteProcessMemory(ph, lp, lvi, Len(lvi), 0)

        For i = 0 To cnt - 1
            SendMessage(lstviewhwnd, LVM_GETITEMTEXT, i, lp)

            ReadProcessMemory(ph, rbuf, textBytes(0), StringBufferLength, 0)
            ReadProcessMemory(ph, lp, lvi, Len(lvi), 0)

            Dim s As Integer

            ' Each byte is taken as one character until the first zero byte.
            For s = LBound(textBytes) To UBound(textBytes)
                If Chr(textBytes(s)) = vbNullChar Then
                    Exit For
                Else
                    rString = rString & Chr(textBytes(s))
                End If
            Next s

            rString = Trim(rString)

            ' For example, Item "bob" matches both "Bob" and "@BOB".
            If LCase(rString) = LCase(Item) Or LCase(rString) = "@" & LCase(Item) Then
                ItemIndex = i
                SLVItemIndex = True
                GoTo ExitFunction
            End If

            ' This clears the text so one row's text is not added onto the next row's.
            rString = String.Empty
        Next
' Both the found and not-found paths reach this point, so the remote memory and the handle are
' always freed here.
ExitFunction:

        ' MEM_RELEASE needs a size of 0 to free the whole allocation.
        VirtualFreeEx(ph, rbuf, 0, MEM_RELEASE)
        VirtualFreeEx(ph, lp, 0, MEM_RELEASE)
        CloseHandle(ph)
    End Function

    ''' <summary>
    ''' Selects the row at ItemIndex. True only means the process was opened; it does not confirm
    ''' that the selection changed.
    ''' </summary>
    Function HighLightSLVItem(ByVal hwnd As Integer, ByVal ItemIndex As Integer) As Boolean
        Dim ph As Integer
        Dim wrPointer As Integer
        Dim pid As Integer
        Dim lvi As LV_ITEMA

        GetWindowThreadProcessId(hwnd, pid)
        If pid <> 0 Then
            ph = OpenProcess(PROCESS_VM_OPERATION + PROCESS_VM_READ + PROCESS_VM_WRITE, 0, pid)
            If ph <> 0 Then
                wrPointer = VirtualAllocEx(ph, 0, Len(lvi), MEM_RESERVE + MEM_COMMIT, PAGE_READWRITE)
                lvi.mask = LVIF_STATE
                ' All bits are set, but stateMask limits the change to the selected bit.
                lvi.state = -1
                lvi.stateMask = LVIS_SELECTED
                WriteProcessMemory(ph, wrPointer, lvi, Len(lvi), 0)
                SendMessage(hwnd, LVM_SETITEMSTATE, ItemIndex, wrPointer)
                VirtualFreeEx(ph, wrPointer, 0, MEM_RELEASE)
                CloseHandle(ph)
                HighLightSLVItem = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the trimmed text of the first selected row, or an empty string when that text is
    ''' blank.
    ''' </summary>
    Function GetSLVSelectedItem(ByVal lstviewhwnd As Integer) As String
        Dim i As Short
        Dim lvi As LV_ITEMA
        Dim pid As Integer, ph As Integer, rString As String = String.Empty, textBytes() As Byte
        Dim SelectedIndex As Integer, cnt As Integer
        ' A start of -1 searches from the first row.
        SelectedIndex = SendMessage(lstviewhwnd, LVM_GETNEXTITEM, -1, LVNI_SELECTED)

        cnt = SendMessage(lstviewhwnd, LVM_GETITEMCOUNT, 0, 0)
        ReDim textBytes(StringBufferLength)
        GetWindowThreadProcessId(lstviewhwnd, pid)
        ph = OpenProcess(PROCESS_VM_OPERATION + PROCESS_VM_READ + PROCESS_VM_WRITE, 0, pid)
        Dim rbuf As Integer = VirtualAllocEx(ph, 0, StringBufferLength, MEM_COMMIT, PAGE_READWRITE)

        lvi.mask = LVIF_TEXT
        lvi.iSubItem = 2
        lvi.pszText = rbuf
        lvi.cchTextMax = StringBufferLength

        Dim lp As Integer = VirtualAllocEx(ph, 0, Len(lvi), MEM_COMMIT, PAGE_READWRITE)
        WriteProcessMemory(ph, lp, lvi, Len(lvi), 0)

        i = SelectedIndex
        SendMessage(lstviewhwnd, LVM_GETITEMTEXT, i, lp)

        ReadProcessMemory(ph, rbuf, textBytes(0), StringBufferLength, 0)
        ReadProcessMemory(ph, lp, lvi, Len(lvi), 0)

        Dim s As Integer

        For s = LBound(textBytes) To UBound(textBytes)
            If Chr(textBytes(s)) = vbNullChar Then
                Exit For
            Else
                rString = rString & Chr(textBytes(s))
            End If
        Next s

        rString = Trim(rString)

        VirtualFreeEx(ph, rbuf, 0, MEM_RELEASE)
        VirtualFreeEx(ph, lp, 0, MEM_RELEASE)
        CloseHandle(ph)

        If Len(rString) > 0 Then
            GetSLVSelectedItem = rString
            Exit Function
        End If
        GetSLVSelectedItem = rString
    End Function
End Module
