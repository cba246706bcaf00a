#!/usr/bin/env bash
# Builds the Windows DLL stand-in (win32stub.c) into the folder given ($1) under every file
# name Mono probes for the DLL names the code declares (user32.dll, "User32", uxtheme.dll, ...).
set -e
OUT="${1:?usage: build.sh <output folder>}"
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -o "$OUT/libwin32stub.so" "$(dirname "$0")/win32stub.c"
for NAME in user32 User32 uxtheme shell32 shlwapi wininet comctl32; do
  ln -sf libwin32stub.so "$OUT/lib$NAME.so"
done
