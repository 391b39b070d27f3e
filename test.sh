#!/bin/sh
# Builds everything, starts the ADAM stand-in if it isn't running, and runs all tests.
set -e
cd "$(dirname "$0")"
./build.sh
stubs/adam/start.sh
xvfb-run -a dotnet test --no-build tests/Tests.vbproj
