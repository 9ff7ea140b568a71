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
# Now and then Mono's libgdiplus corrupts its own heap while windows are drawn, and the test
# host dies ("Test host process crashed") or hangs in Mono's crash reporter or in a test (a test
# is stopped after 5 minutes, named, and counted as a crash; the whole run after 20, as it takes
# about 4 here and more than twice that on a slower or busier machine); such a run is made once
# more, a failed test is not.
# Xvfb runs with -noreset: reset when a test host leaves, it refused the next one's first
# connection now and then under load ("Could not open display").
log="$(mktemp)"
crashed() { grep -q "Test host process crashed" "$log"; }
for try in 1 2; do
  status=0
  timeout -k 10 1200 xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test GARTARO.sln --no-build -nologo -v q -m:1 \
    --blame-hang --blame-hang-timeout 5min --blame-hang-dump-type none 2>&1 | tee "$log" || status=$?
  [ "$status" = 0 ] && ! crashed && exit 0
  [ "$status" = 124 ] || crashed || exit 1
done
exit 1
