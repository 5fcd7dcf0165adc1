#!/usr/bin/env bash
# Stops what scripts/start-web.sh, start-sql.sh and start-desktop.sh started (nginx, fastcgi-mono-server4, the SQL Server stand-in, Xvfb).
cd "$(dirname "$0")/.."
[ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)" 2>/dev/null
for p in fastcgi sql xvfb; do
  [ -f "run/$p.pid" ] && { pkill -P "$(cat run/$p.pid)" 2>/dev/null; kill "$(cat run/$p.pid)" 2>/dev/null; rm -f "run/$p.pid"; }
done
exit 0
