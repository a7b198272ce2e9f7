#!/bin/bash
# Builds the whole kit: the drive C: stand-in library (stubs/cdrive) and every project of
# Enterprise.sln (the four programs, the stand-ins, the tests). Usage: ./build.sh
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o stubs/cdrive/libcdrive.so stubs/cdrive/cdrive.c -ldl
dotnet build Enterprise.sln -nologo -v q -clp:ErrorsOnly "$@"
