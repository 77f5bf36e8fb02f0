#!/usr/bin/env bash
# Starts the agent's desktop (001_DalbeLio) under Mono, on $DISPLAY or a virtual display.
# DalbeLio.ini beside the executable is written on the first start: the server on loopback,
# port 5000, and the integration port 3300 (3000 is the server's Concentre port).
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
bin="$root/001_DalbeLio/src/bin/Debug/net48"
[ -f "$bin/DalbeLio.exe" ] || bash "$root/scripts/build.sh"
if [ ! -f "$bin/DalbeLio.ini" ]; then
    printf '[Parametros]\nIPLanmeZoServer=127.0.0.1\nPortaLanmeZoServer=5000\nPortaIntegracao=3300\n' > "$bin/DalbeLio.ini"
fi
cd "$bin"
export MONO_IOMAP=all
export LANG=pt_BR.UTF-8
# Mono's moving collector repeats hash codes (see README); its WinForms text cache keys on them too
export MONO_ENV_OPTIONS=--gc=boehm
# Mono's WebBrowser takes its engine from mono-webkit.dll (stubs/mono-webkit)
export MONO_BROWSER_ENGINE=webkit
if [ -n "$DISPLAY" ]; then exec mono DalbeLio.exe "$@"; else exec xvfb-run -a -s "-screen 0 1024x768x24" mono DalbeLio.exe "$@"; fi
