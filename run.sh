#!/usr/bin/env bash
# Starts CsvImport: creates and starts the database when needed, builds, makes the folders that the
# shipped settings and definition name, and runs the program under Mono (under Xvfb without a display).
# Arguments go to the program: ./run.sh 1 is the unattended run.
set -euo pipefail
cd "$(dirname "$0")"
bash db/create.sh
dotnet build src/CsvImport.vbproj -v q -nologo
mkdir -p /tmp/Mate/{READ_FILE,READ_OK_FILE,READ_NG_FILE,CSV,PDF,LOG}
cd src/bin/Debug/net48
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then exec mono CsvImport.exe "$@"; else exec xvfb-run -a mono CsvImport.exe "$@"; fi
