#!/usr/bin/env bash
# Builds src/ and serves it at http://127.0.0.1:PORT/menu.aspx (PORT: the argument, 8080 by default)
# with fastcgi-mono-server4 behind nginx, until it is stopped.
set -e
cd "$(dirname "$0")"
port=${1:-8080}
fcgi=$((port + 1))
root=$(pwd)/src
run=$(mktemp -d)
dotnet build src/AspxZip.vbproj --nologo -v q -clp:NoSummary
sed "s|@PORT@|$port|; s|@FCGI@|$fcgi|; s|@ROOT@|$root|" nginx.conf > "$run/nginx.conf"
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:$fcgi /printlog=false &
mono_pid=$!
nginx -p "$run" -c "$run/nginx.conf" &
nginx_pid=$!
trap 'kill $nginx_pid $mono_pid 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
echo "http://127.0.0.1:$port/menu.aspx"
wait
