#!/bin/sh
# Builds every part, the example and the stand-ins (the native advapi32 one with gcc).
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -Wall -o stubs/advapi32/libadvapi32.so stubs/advapi32/advapi32.c
for p in 001_AuthenticateAuthorizeConfigPerso/example/Example.vbproj tests/Tests.vbproj; do
  dotnet build -nologo -v q "$p"
done
