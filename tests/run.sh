#!/usr/bin/env bash
# Builds, starts PostgreSQL and runs the tests under mono and Xvfb (the README's test command).
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
bash "$top/stubs/OracleClient/start-db.sh"
dotnet build "$top/tests/MT0527.Tests.vbproj"
cd "$top/tests/bin/Debug/net48"
MONO_IOMAP=all xvfb-run -a mono xunit.console.exe MT0527.Tests.dll -noappdomain -parallel none
