#!/usr/bin/env bash
# Builds both programs, their tests, the stand-ins in stubs/, and puts the native stand-ins
# (stubs/win32) beside every executable that calls them.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
native="$root/.build/native"
mkdir -p "$native"
build_lib() { # source, then every file name Mono may look for
    local src=$1; shift
    gcc -shared -fPIC -O2 -D_GNU_SOURCE -o "$native/$1" "stubs/win32/$src"
    local first=$1; shift
    for n in "$@"; do cp "$native/$first" "$native/$n"; done
}
build_lib kernel32.c libKernel32.so libkernel32.so
for p in $(ls stubs/win32/*.c | grep -v kernel32.c); do
    name=$(basename "$p" .c)
    [ -f "stubs/win32/$name.names" ] || continue
    build_lib "$name.c" $(cat "stubs/win32/$name.names")
done
for proj in 002_AttenderServidor/tests/AttenderServidor.Tests.vbproj $(ls 001_DalbeLio/tests/*.vbproj 2>/dev/null) $(ls stubs/*/*.vbproj | grep -v Unikey); do
    if ! dotnet build "$proj" -nologo -v q > "$root/.build/build.log" 2>&1; then
        grep -E "error" "$root/.build/build.log" | sort -u; echo "build failed: $proj"; exit 1
    fi
done
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472)
lame="$root/stubs/lame/bin/Debug/net48/lame.exe"
webkit="$root/stubs/mono-webkit/bin/Debug/net48/mono-webkit.dll"
for dir in 001_DalbeLio/src/bin/Debug/net48 001_DalbeLio/tests/bin/Debug/net48; do
    [ -d "$dir" ] && cp "$lame" "$webkit" "$dir/"
done
for dir in 002_AttenderServidor/src/bin/Debug/net48 002_AttenderServidor/tests/bin/Debug/net48 \
           001_DalbeLio/src/bin/Debug/net48 001_DalbeLio/tests/bin/Debug/net48; do
    [ -d "$dir" ] || continue
    cp "$native"/* "$dir/"
    case $dir in */tests/*) cp "$runner"/* "$dir/" ;; esac
done
