#!/usr/bin/env bash
# Installs what building, running and testing need (Debian packages; run as root). Idempotent.
set -e
PKGS="mono-complete mono-runtime-boehm libgdiplus xvfb xauth mariadb-server odbc-mariadb unixodbc lame gcc"
missing=""
for p in $PKGS; do
    dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
    export DEBIAN_FRONTEND=noninteractive
    apt-get update -qq
    apt-get install -y -qq $missing >/dev/null
fi
