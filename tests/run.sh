#!/usr/bin/env bash
# Builds the program and its tests, and runs the tests (needs PostgreSQL and the printer from
# stubs/, and a DISPLAY). Results: tests/TestResults/results.xml
set -e
cd "$(dirname "$0")/.."
dotnet build tests/H2432MT.Tests/H2432MT.Tests.vbproj -nologo -v q
out=tests/H2432MT.Tests/bin/Debug/net48
mkdir -p tests/TestResults
cd "$out" && MONO_IOMAP=all mono xunit.console.exe H2432MT.Tests.dll -noshadow -parallel none -xml ../../../../TestResults/results.xml "$@"
