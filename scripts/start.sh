#!/usr/bin/env bash
# Starts AuditoriaIVA on the local MariaDB: on the user's display, or under Xvfb where there is none.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all LANG=${LANG:-C.UTF-8} PATH="$PWD/stubs/Viewers:$PATH"
bash scripts/install.sh
mariadb-admin --socket=${DBDIR:-/tmp/auditoriaiva-db}/run/mysqld.sock -uroot ping >/dev/null 2>&1 || bash db/mariadb.sh start
dotnet build 001_AuditoriaIVA/src/AuditoriaIVA.vbproj -nologo -v q
exe=001_AuditoriaIVA/src/bin/Debug/net48/AuditoriaIVA.exe
if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a -s "-screen 0 1280x1024x24" mono "$exe"; fi
