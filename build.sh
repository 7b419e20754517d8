#!/bin/sh
# Builds everything: the engine stand-in (native), then every project of AddIns.sln.
set -e
cd "$(dirname "$0")"
sh stubs/JB7Trans/build.sh stubs/JB7Trans/bin
dotnet build AddIns.slnx -nologo -v q "$@"
