#!/usr/bin/env bash
# Starts the desktop report designer (ReportDesigner): the SQL Server stand-in (kept database) where it
# is not running, a display (Xvfb on :99 where there is none), then the program from its own folder
# with MONO_IOMAP=all (the code joins paths with "\").
set -euo pipefail
cd "$(dirname "$0")/.."
mkdir -p run
[ -f run/sql.pid ] && kill -0 "$(cat run/sql.pid)" 2>/dev/null || scripts/start-sql.sh
dotnet build -nologo -v q ReportDesigner/src/ReportDesigner.vbproj
if [ -z "${DISPLAY:-}" ]; then
  export DISPLAY=:99
  pgrep -f "Xvfb :99" >/dev/null || { nohup Xvfb :99 -screen 0 1280x800x24 >run/xvfb.log 2>&1 & echo $! >run/xvfb.pid; sleep 1; }
fi
cd ReportDesigner/src/bin/Debug/net48
MONO_IOMAP=all exec mono ReportDesigner.exe
