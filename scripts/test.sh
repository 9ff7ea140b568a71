#!/usr/bin/env bash
# Restores and builds the whole solution, then runs every test project under Mono
# (through xvfb-run, since WinForms needs a display), with the local PostgreSQL ready.
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
cd "$root"
bash scripts/db.sh
bash scripts/printer.sh
dotnet restore GARTARO.sln -v q
dotnet build GARTARO.sln --no-restore -nologo -v q
# One test assembly at a time: they share the display, the database and the settings file.
xvfb-run -a dotnet test GARTARO.sln --no-build -nologo -v q -m:1
