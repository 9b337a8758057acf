#!/bin/sh
# Builds the native stand-ins into stubs/native/lib (put that folder on LD_LIBRARY_PATH).
set -e
cd "$(dirname "$0")"
mkdir -p lib
cc -shared -fPIC -O2 -o lib/libkernel32.so kernel32.c
for name in BQTimeLock2016 BQTimeLock2016x64 BQTimeLock2016Netx64; do
    cc -shared -fPIC -O2 -o "lib/lib$name.so" timelock.c
done
