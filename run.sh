#!/usr/bin/env bash
# Builds and runs the report module on this machine.
#   bash run.sh test                        build, then run the tests
#   bash run.sh example CLASS FUNCTION ...  build, then run the example (see README.md)
# Both install Mono where it is missing, start PostgreSQL with the schema on a scratch
# cluster where it is not up, and start the report server stand-in where it is not up.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
PGDATA=/tmp/welnono-pg
PGPORT=54329
RSPORT=8089

if ! command -v mono >/dev/null || [ ! -d /usr/lib/mono/4.5/Facades ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel >/dev/null
fi

if ! "$PGBIN/pg_isready" -q -h 127.0.0.1 -p $PGPORT; then
  if [ ! -f $PGDATA/PG_VERSION ]; then
    mkdir -p $PGDATA && chown postgres $PGDATA
    su postgres -c "$PGBIN/initdb -D $PGDATA -U postgres --auth=trust" >/dev/null
  fi
  su postgres -c "$PGBIN/pg_ctl -s -D $PGDATA -l $PGDATA/log -w -o '-p $PGPORT -k /tmp -c listen_addresses=127.0.0.1' start"
fi
PSQL="psql -q -h 127.0.0.1 -p $PGPORT -U postgres -v ON_ERROR_STOP=1"
if [ -z "$($PSQL -tAc "SELECT 1 FROM pg_database WHERE datname = 'welnono'")" ]; then
  $PSQL -c "CREATE DATABASE welnono"
  $PSQL -d welnono -f src/Database/WELNONO.sql
fi

for project in stubs/ReportServer/ReportServer.vbproj example/Example.vbproj tests/WELNONO.Tests.vbproj; do
  dotnet build -v q -nologo $project >/tmp/welnono-build.log || { cat /tmp/welnono-build.log; exit 1; }
done
mkdir -p /tmp/welnono/Reports /tmp/welnono/RegularReports
if ! (exec 3<>/dev/tcp/127.0.0.1/$RSPORT) 2>/dev/null; then
  mono stubs/ReportServer/bin/Debug/net48/ReportServer.exe http://127.0.0.1:$RSPORT/ >/tmp/welnono/reportserver.log 2>&1 &
  trap "kill $!" EXIT
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$RSPORT) 2>/dev/null && break; sleep 0.2; done
fi

case "${1:-}" in
  test) dotnet test --no-build -nologo tests/WELNONO.Tests.vbproj ;;
  example) shift; mono example/bin/Debug/net48/Example.exe "$@" ;;
  *) echo "usage: bash run.sh test | bash run.sh example CLASS FUNCTION [ARG ...]"; exit 2 ;;
esac
