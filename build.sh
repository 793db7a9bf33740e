#!/bin/sh
# Builds the native stand-ins in stubs/native, then every part, the stubs and the tests.
set -e
cd "$(dirname "$0")"
for lib in comctl32 kernel32; do
    gcc -shared -fPIC -O2 -o "stubs/native/lib$lib.so" "stubs/native/$lib.c"
done
dotnet build WSIA.slnx -nologo -v quiet
