#!/usr/bin/env bash
# Installs what building, running and testing need (Debian packages; run as root). Idempotent.
set -e
PKGS="locales mono-complete mono-runtime-boehm libgdiplus xvfb xauth mariadb-server odbc-mariadb unixodbc lame gcc"
missing=""
for p in $PKGS; do
    dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
    export DEBIAN_FRONTEND=noninteractive
    apt-get update -qq
    apt-get install -y -qq $missing >/dev/null
fi
# both programs are Brazilian: they read and write dates day first (pt_BR)
locale -a 2> /dev/null | grep -qi '^pt_BR.utf8$' || localedef -i pt_BR -f UTF-8 pt_BR.UTF-8
