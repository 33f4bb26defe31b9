#!/usr/bin/env bash
# Builds the program, its stand-ins and its tests, starts the company database and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"
stubs/Optima/baza.sh
export LANG=pl_PL.UTF-8 MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en
trap "pkill -f '$PWD/stubs/Google/bin' || true" EXIT
xvfb-run -a dotnet test tests/JKImportROCallanor.Tests.vbproj
