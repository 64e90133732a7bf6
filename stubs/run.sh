#!/usr/bin/env bash
# Builds the stand-ins of this folder (win32.c for Windows' DLLs, client/ for the chat client),
# runs the client stand-in once so that it records its install in the registry, and then runs the
# given command with the Windows stand-in, the sample desktop and a Windows folder in reach.
set -e
here=$(cd "$(dirname "$0")" && pwd)
# A Windows folder without SysWOW64, as on a 32-bit Windows.
mkdir -p "$here/bin/windir"
gcc -shared -fPIC -O2 -Wall -o "$here/bin/libwin32stub.so" "$here/win32.c"
for name in user32 USER32 kernel32 shfolder; do
    ln -sf libwin32stub.so "$here/bin/lib$name.so"
done
dotnet build "$here/client/ChatClient.vbproj" -o "$here/bin/client" -v q -nologo
mono "$here/bin/client/paltalk.exe"
export LD_LIBRARY_PATH="$here/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export STUB_DESKTOP="$here/desktop.txt" WINDIR="$here/bin/windir"
exec "$@"
