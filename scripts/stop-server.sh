#!/usr/bin/env bash
# Stops the server started by scripts/start-server.sh (the service's OnStop ends its loop and logs
# it), then the exchange and web module stand-ins. The database keeps running (scripts/db.sh stop).
root=$(cd "$(dirname "$0")/.." && pwd)
run="$root/.build/run"
if [ -f "$run/server.lock" ]; then
    pid=$(cat "$run/server.lock")
    kill -TERM "$pid" 2> /dev/null
    for _ in $(seq 1 40); do kill -0 "$pid" 2> /dev/null || break; sleep 0.25; done
    rm -f "$run/server.lock"
fi
for stand_in in pabx webmodulo; do
    [ -f "$run/$stand_in.pid" ] && kill "$(cat "$run/$stand_in.pid")" 2> /dev/null
    rm -f "$run/$stand_in.pid"
done
exit 0
