#!/usr/bin/env bash
# Installs what is missing, builds every part and runs all tests under Mono.
set -euo pipefail
cd "$(dirname "$0")"

need=()
for p in mono:mono-complete fastcgi-mono-server4:mono-fastcgi-server4 nginx:nginx-light curl:curl; do
  command -v "${p%%:*}" >/dev/null || need+=("${p#*:}")
done
if [ ${#need[@]} -gt 0 ]; then
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO="sudo"
  $SUDO apt-get update
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y "${need[@]}"
fi

dotnet build 004_DraleLia/DraleLia.csproj
dotnet build tests/DraleLia.Tests/DraleLia.Tests.csproj
dotnet build tests/Lib.Tests/Lib.Tests.vbproj
dotnet build tests/Web.Tests/Web.Tests.vbproj

export SQL_DB=run/test.db
scripts/start-sql.sh --fresh
trap scripts/stop.sh EXIT
scripts/start-web.sh

runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
export MONO_IOMAP=all
mono "$runner" tests/DraleLia.Tests/bin/Debug/net48/DraleLia.Tests.dll tests/Lib.Tests/bin/Debug/net48/Lib.Tests.dll \
  tests/Web.Tests/bin/Debug/net48/Web.Tests.dll
