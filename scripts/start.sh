#!/usr/bin/env bash
# Starts one of the programs from bin/ under Mono: the main program by default,
# or the one named (AppErrors: the settlements directory editor; UserInfo: the diagnostics collector).
# Builds first when the exe is missing, makes sure PostgreSQL runs with the schema,
# and uses xvfb-run when there is no display.
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
cd "$root"
exe="${1:-CreditorClaims}"; shift || true
[ -f "bin/$exe.exe" ] || dotnet build GARTARO.sln -nologo -v q
if [ ! -f "bin/$exe.exe" ]; then echo "bin/$exe.exe is not built yet (see README: parts not in the build)"; exit 1; fi
bash scripts/db.sh
export MONO_IOMAP=all
cd bin
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$exe.exe" "$@"; else exec mono "$exe.exe" "$@"; fi
