#!/usr/bin/env bash
# Installs what is missing, builds every part and runs all tests under Mono.
set -euo pipefail
cd "$(dirname "$0")"

need=()
for p in mono:mono-complete fastcgi-mono-server4:mono-fastcgi-server4 nginx:nginx-light Xvfb:xvfb curl:curl; do
  command -v "${p%%:*}" >/dev/null || need+=("${p#*:}")
done
if [ ${#need[@]} -gt 0 ]; then
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO="sudo"
  $SUDO apt-get update
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y "${need[@]}"
fi

dotnet build DraleLia/DraleLia.csproj
for t in DraleLia.Tests/DraleLia.Tests.csproj Lib.Tests/Lib.Tests.vbproj Web.Tests/Web.Tests.vbproj Desktop.Tests/Desktop.Tests.vbproj; do
  dotnet build "tests/$t"
done

export SQL_DB=run/test.db
scripts/start-sql.sh --fresh
trap 'scripts/stop.sh; [ -n "${xvfb:-}" ] && kill "$xvfb"' EXIT
scripts/start-web.sh
if [ -z "${DISPLAY:-}" ]; then
  export DISPLAY=:98
  Xvfb :98 -screen 0 1280x800x24 >run/xvfb-test.log 2>&1 & xvfb=$!
  sleep 1
fi

runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472"
export MONO_IOMAP=all
rc=0
mono "$runner/xunit.console.exe" tests/DraleLia.Tests/bin/Debug/net48/DraleLia.Tests.dll \
  tests/Lib.Tests/bin/Debug/net48/Lib.Tests.dll tests/Web.Tests/bin/Debug/net48/Web.Tests.dll || rc=1
# the desktop program finds its files next to the running program: the runner goes there
desktop=tests/Desktop.Tests/bin/Debug/net48
cp "$runner"/* "$desktop/"
(cd "$desktop" && mono ./xunit.console.exe Desktop.Tests.dll) || rc=1
exit $rc
