#!/usr/bin/env bash
# Starts the server (002_AttenderServidor) as a service with mono-service, after what it needs:
# the database and the SQL Server stand-in (scripts/db.sh) and the exchange stand-in
# (stubs/pabx, link port 7001, control port 7002), and the web module stand-in the desktops ask
# (stubs/webmodulo, http://127.0.0.1/, its log in .build/run/webmodulo.log). AttenderServidor.ini
# beside the executable is written on the first start: loopback addresses, the ports in use, the
# database settings.
# scripts/stop-server.sh stops it.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
bin="$root/002_AttenderServidor/src/bin/Debug/net48"
run="$root/.build/run"
mkdir -p "$run"
web="$root/stubs/webmodulo/bin/Debug/net48/ModuloWeb.exe"
[ -f "$bin/AttenderServidor.exe" ] && [ -f "$root/stubs/pabx/bin/Debug/net48/Pabx.exe" ] && [ -f "$web" ] || bash "$root/scripts/build.sh"
bash "$root/scripts/db.sh" start
if ! (exec 3<>/dev/tcp/127.0.0.1/80) 2> /dev/null; then
    nohup mono "$web" 80 "Driver={MariaDB Unicode};Server=127.0.0.1;Port=13306;Database=attender;Uid=attender;Pwd=ctiadmin" \
        < /dev/null > "$run/webmodulo.log" 2>&1 &
    echo $! > "$run/webmodulo.pid"
fi
if ! (exec 3<>/dev/tcp/127.0.0.1/7001) 2> /dev/null; then
    nohup mono "$root/stubs/pabx/bin/Debug/net48/Pabx.exe" 7001 7002 < /dev/null > "$run/pabx.log" 2>&1 &
    echo $! > "$run/pabx.pid"
    for _ in $(seq 1 40); do (exec 3<>/dev/tcp/127.0.0.1/7001) 2> /dev/null && break; sleep 0.25; done
fi
if [ ! -f "$bin/AttenderServidor.ini" ]; then
    # SenhaSQL is stored as clsParametro.Criptografa stores it: character k (from 0) + 90 + 3*(k mod 6)
    senha=$(python3 -c "print(''.join(chr(ord(c) + 90 + 3 * (k % 6)) for k, c in enumerate('ctiadmin')))")
    cat > "$bin/AttenderServidor.ini" <<INI
[Parametros]
PortaTCP=5000
HostTCP=127.0.0.1
Concentre_Porta=3000
Concentre_Ip=127.0.0.1
URA_Porta=4000
CTI_Draravo_Ip=127.0.0.1
CTI_Draravo_Porta=7001
DriverSQL={MariaDB Unicode}
ServidorSQL=127.0.0.1;Port=14330
BancoSQL=attender
UsuarioSQL=attender
SenhaSQL=$senha
GravarLogErro=1
GravarLogPacotes=1
GravarLogEventos=1
INI
fi
cd "$bin"
export MONO_IOMAP=all
export LANG=pt_BR.UTF-8
# the server keys its agent sockets by hash code: the non-moving collector keeps those unique
export MONO_ENV_OPTIONS=--gc=boehm
mono-service -l:"$run/server.lock" -d:"$bin" AttenderServidor.exe
for _ in $(seq 1 60); do (exec 3<>/dev/tcp/127.0.0.1/5000) 2> /dev/null && break; sleep 0.5; done
echo "server started (agents on 127.0.0.1:5000)"
