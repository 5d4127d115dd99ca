#!/usr/bin/env bash
# bash run.sh test              installs what is missing, starts PostgreSQL with the schema, builds and runs the tests
# bash run.sh example ARGS...   the same, then runs the example program with ARGS
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! ls /usr/lib/postgresql/*/bin/pg_ctl >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb postgresql >/dev/null
fi
# A throwaway PostgreSQL on 127.0.0.1:54329, data in /tmp/negempresa-pg; the server runs as postgres when started by root.
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
PGDATA=/tmp/negempresa-pg
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -s "$PGDATA/PG_VERSION" ]; then
  mkdir -p "$PGDATA"; [ "$(id -u)" = 0 ] && chown postgres "$PGDATA"
  as_pg "$PGBIN/initdb" -D "$PGDATA" -A trust -U postgres >/dev/null
fi
"$PGBIN/pg_isready" -q -h 127.0.0.1 -p 54329 ||
  as_pg "$PGBIN/pg_ctl" -D "$PGDATA" -w -l "$PGDATA/log" -o "-c listen_addresses=127.0.0.1 -p 54329 -k /tmp" start >/dev/null
psql="env PGOPTIONS=--client-min-messages=warning psql -h 127.0.0.1 -p 54329 -U postgres -q -v ON_ERROR_STOP=1"
[ "$($psql -tAc "SELECT 1 FROM pg_database WHERE datname='negempresa'")" = 1 ] || $psql -c "CREATE DATABASE negempresa"
$psql -d negempresa -f src/Empresa.sql
# A failed call shows a message box: it needs a display, so xvfb-run gives one where there is none.
display() { if [ -n "${DISPLAY:-}" ]; then "$@"; else xvfb-run -a "$@"; fi; }
case "${1:-}" in
  test) display dotnet test tests ;;
  example) shift; out=$(dotnet build example -v q -nologo) || { echo "$out"; exit 1; }; display mono example/bin/Debug/net48/NEGEmpresa.Ejemplo.exe "$@" ;;
  *) echo "usage: bash run.sh test | bash run.sh example ID_EMPRESA ID_HIJA METODO [ARGUMENTOS...]" >&2; exit 2 ;;
esac
