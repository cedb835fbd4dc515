#!/usr/bin/env bash
# Installs, starts the local MariaDB, builds both parts and runs the tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
# A large nursery: the collector doesn't run between two calls, so a file left open is still open.
export MONO_GC_PARAMS=nursery-size=64m MONO_IOMAP=all LANG=C.UTF-8 LC_ALL=C.UTF-8 PATH="$PWD/stubs/Viewers:$PATH"
bash scripts/install.sh
# Mono's file dialog falls back to ~/Desktop when its last folder is gone, and says so in a box that stops the run.
mkdir -p "$HOME/Desktop"
bash db/mariadb.sh start
trap 'bash scripts/servers.sh stop; bash db/mariadb.sh stop' EXIT
bash scripts/servers.sh start
dotnet build tests/Tests.vbproj -nologo -v q
set +e
xvfb-run -a dotnet test tests/Tests.vbproj --no-build -nologo 2>&1 | tee /tmp/auditoriaiva-test.log
rc=${PIPESTATUS[0]}
set -e
sum=$(grep -E "(Passed|Failed)!" /tmp/auditoriaiva-test.log | tail -1)
p=$(echo "$sum" | sed -nE 's/.*Passed: *([0-9]+).*/\1/p'); f=$(echo "$sum" | sed -nE 's/.*Failed: *([0-9]+).*/\1/p')
echo "${p:-0} passed, ${f:-0} failed"
exit $rc
