#!/usr/bin/env bash
# Builds and runs the report module on this machine.
#   bash run.sh test                        build, then run the tests
#   bash run.sh example CLASS FUNCTION ...  build, then run the example (see README.md)
#   bash run.sh psql [ARG ...]              psql on the module's database
# Both install Mono where it is missing, start PostgreSQL with the schema on a scratch
# cluster where it is not up, and start the report server stand-in where it is not up;
# what they start, they stop when they end.
set -euo pipefail
CALLER=$(pwd)
cd "$(dirname "$0")"
ROOT=$(pwd)
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
PGDATA=/tmp/welnono-pg
PGPORT=54329
RSPORT=8089
PGSTARTED= RSPID=
trap '[ -z "$RSPID" ] || kill $RSPID; [ -z "$PGSTARTED" ] || su postgres -c "$PGBIN/pg_ctl -s -D $PGDATA -m fast stop"' EXIT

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
  PGSTARTED=1
fi
PSQL="psql -q -h 127.0.0.1 -p $PGPORT -U postgres -v ON_ERROR_STOP=1"
if [ -z "$($PSQL -tAc "SELECT 1 FROM pg_database WHERE datname = 'welnono'")" ]; then
  $PSQL -c "CREATE DATABASE welnono"
  $PSQL -d welnono -f src/Database/WELNONO.sql
fi
if [ "${1:-}" = psql ]; then shift; cd "$CALLER"; $PSQL -d welnono "$@"; exit; fi

for project in stubs/ReportServer/ReportServer.vbproj example/Example.vbproj tests/WELNONO.Tests.vbproj; do
  dotnet build -v q -nologo $project >/tmp/welnono-build.log || { cat /tmp/welnono-build.log; exit 1; }
done
mkdir -p /tmp/welnono/Reports /tmp/welnono/RegularReports
if ! (exec 3<>/dev/tcp/127.0.0.1/$RSPORT) 2>/dev/null; then
  mono stubs/ReportServer/bin/Debug/net48/ReportServer.exe http://127.0.0.1:$RSPORT/ >/tmp/welnono/reportserver.log 2>&1 &
  RSPID=$!
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$RSPORT) 2>/dev/null && break; sleep 0.2; done
fi

case "${1:-}" in
  test) dotnet test --no-build -nologo tests/WELNONO.Tests.vbproj ;;
  example) shift; cd "$CALLER"; mono "$ROOT/example/bin/Debug/net48/Example.exe" "$@" ;;
  *) echo "usage: bash run.sh test | bash run.sh example CLASS FUNCTION [ARG ...] | bash run.sh psql [ARG ...]"; exit 2 ;;
esac
