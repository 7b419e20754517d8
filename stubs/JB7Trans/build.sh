#!/bin/sh
# build.sh - builds the STAND-IN for the translation engine (libJB7Trans.so) and puts its
# dictionary beside it.  Usage: build.sh [OUT]   (OUT defaults to this script's folder)
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
OUT=${1:-$HERE}
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -o "$OUT/libJB7Trans.so" "$HERE/JB7Trans.c" -ldl -lpthread
if [ "$(cd "$OUT" && pwd)" != "$HERE" ]; then
    cp "$HERE/JB7Trans.dic" "$OUT/JB7Trans.dic"
fi
