#!/usr/bin/env bash
# Builds, starts PostgreSQL and runs the tests under mono and Xvfb (the README's test command).
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
bash "$top/stubs/OracleClient/start-db.sh"
dotnet build "$top/tests/MT0527.Tests.vbproj"
cd "$top/tests/bin/Debug/net48"
# -noreset: Mono opens the display, closes it and opens it again at once; an Xvfb that resets when its
# last client leaves drops that second connection now and then ("Could not open display").
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono xunit.console.exe MT0527.Tests.dll -noappdomain -parallel none
