#!/usr/bin/env bash
# Builds everything and runs every test project under Mono (and a virtual display); prints
# the totals as "N passed, N failed". Exits non-zero when a build or a test fails.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
bash "$root/scripts/build.sh"
bash "$root/scripts/db.sh" reset
export MONO_IOMAP=all
# Mono's moving collector reuses an object's hash code for a new object once the first has moved;
# the server keys its agent sockets by hash code, so it runs on the non-moving collector.
export MONO_ENV_OPTIONS=--gc=boehm
# Mono's WebBrowser takes its engine from mono-webkit.dll (stubs/mono-webkit)
export MONO_BROWSER_ENGINE=webkit
passed=0; failed=0; status=0
for dir in 002_AttenderServidor/tests 001_DalbeLio/tests; do
    bin="$root/$dir/bin/Debug/net48"
    [ -d "$bin" ] || continue
    dll=$(ls "$bin"/*.Tests.dll | head -1)
    # both programs are Brazilian: dates day first, texts in Portuguese (pt_BR)
    # a run that printed its summary but did not exit cleanly (Mono can keep a WinForms thread
    # waiting after a message box, or throw from GDI+ while shutting down) is judged by its summary
    rc=0
    out=$(cd "$bin" && env LANG=pt_BR.UTF-8 timeout 120 xvfb-run -a -s "-screen 0 1024x768x24" mono xunit.console.exe "$(basename "$dll")" -noappdomain -noshadow -parallel none 2>&1) || rc=$?
    if [ "$rc" != 0 ] && echo "$out" | grep -q "Total: "; then rc=0; fi
    [ "$rc" = 0 ] || status=1
    echo "$out" | grep -vE "^\s*$" | grep -E "\[FAIL\]|Total:|Assert|Expected|Actual|Exception|   at " | head -200 || true
    line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
    total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
    errs=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
    fail=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
    skip=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
    [ -n "$total" ] || { total=0; fail=1; errs=0; skip=0; status=1; }
    passed=$((passed + total - fail - errs - skip)); failed=$((failed + fail + errs))
done
echo "$passed passed, $failed failed"
[ "$failed" = 0 ] && [ "$status" = 0 ]
