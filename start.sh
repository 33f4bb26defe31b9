#!/usr/bin/env bash
# Starts the program with what it needs from stubs/: the company database and the Google stand-in.
set -euo pipefail
cd "$(dirname "$0")"
stubs/Optima/baza.sh
dotnet build -v q src/JKImportROCallanor.vbproj
dotnet build -v q stubs/Google/Google.vbproj
mono stubs/Google/bin/Debug/net48/Google.exe 8089 stubs/Google/data jk-import-ro-test.apps.local sekret-testowy &
trap 'kill $!' EXIT
export LANG=pl_PL.UTF-8 MONO_IOMAP=all GOOGLE_STANDIN_URL=http://127.0.0.1:8089 BROWSER="$PWD/stubs/Google/przegladarka.sh"
if [ -n "${DISPLAY:-}" ]; then
    mono src/bin/Debug/net48/JKImportROCallanor.exe
else
    xvfb-run -a mono src/bin/Debug/net48/JKImportROCallanor.exe
fi
