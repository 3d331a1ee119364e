#!/usr/bin/env bash
# Builds the program and its tests, then runs the tests under Mono and Xvfb against the database
# csvimport_test (created when missing). The console runner runs from the tests' output folder, so the
# program under test finds its INI folder there.
set -euo pipefail
cd "$(dirname "$0")/.."
bash db/create.sh csvimport_test
dotnet build tests/CsvImport.Tests.vbproj
cd tests/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a mono xunit.console.exe CsvImport.Tests.dll -noappdomain
