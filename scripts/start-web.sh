#!/usr/bin/env bash
# Starts the web application DraleLia (web service LpWs.asmx and admin pages) on
# http://127.0.0.1:$WEB_PORT/ (default 8080): the SQL Server stand-in (kept database), then
# fastcgi-mono-server4 on the web root (port $FCGI_PORT, default 9000) and nginx in front.
set -euo pipefail
cd "$(dirname "$0")/.."
port="${WEB_PORT:-8080}"
fcgi="${FCGI_PORT:-9000}"
root="$PWD/DraleLia/src"
run="$PWD/run"
mkdir -p "$run"
[ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)" 2>/dev/null || true
[ -f run/fastcgi.pid ] && kill "$(cat run/fastcgi.pid)" 2>/dev/null && sleep 1 || true
[ -f run/sql.pid ] && kill -0 "$(cat run/sql.pid)" 2>/dev/null || scripts/start-sql.sh
if (echo >"/dev/tcp/127.0.0.1/$fcgi") 2>/dev/null; then echo "port $fcgi is in use" >&2; exit 1; fi
dotnet build -nologo -v q DraleLia/DraleLia.csproj
dotnet build -nologo -v q stubs/AutoLicGenerator/AutoLicGenerator.csproj
dotnet build -nologo -v q DraleLia/src/App.vbproj
cd "$root"
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:. /socket=tcp:127.0.0.1:"$fcgi" >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cd "$OLDPWD"
sed -e "s|@PORT@|$port|; s|@FCGI_PORT@|$fcgi|; s|@ROOT@|$root|; s|@RUN@|$run|g" scripts/nginx.conf >"$run/nginx.conf"
nginx -c "$run/nginx.conf" -e "$run/nginx-error.log"
for _ in $(seq 1 150); do
  if curl -fs -m 60 -o /dev/null "http://127.0.0.1:$port/LpWs.asmx"; then echo "web application on http://127.0.0.1:$port/"; exit 0; fi
  sleep 0.4
done
echo "the web application did not answer" >&2; tail -20 "$run/fastcgi.log" >&2; exit 1
