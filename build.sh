#!/bin/sh
# Builds everything: the engine and Windows DLL stand-ins (native), then every project of AddIns.sln.
set -e
cd "$(dirname "$0")"
sh stubs/JB7Trans/build.sh stubs/JB7Trans/bin
mkdir -p stubs/Win32/bin
gcc -shared -fPIC -O2 -o stubs/Win32/bin/libWin32.so stubs/Win32/Win32.c -lfontconfig
dotnet build AddIns.slnx -nologo -v q "$@"
