#!/bin/sh
# Builds the Win32 clipboard stand-in as the two libraries that FormActivation's DllImports name.
set -e
cd "$(dirname "$0")"
mkdir -p lib
gcc -shared -fPIC -O2 -o lib/libuser32.so win32clipboard.c
cp lib/libuser32.so lib/libkernel32.so
