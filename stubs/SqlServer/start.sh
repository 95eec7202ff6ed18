#!/usr/bin/env bash
# Starts the SQL Server stand-in (see Program.cs): a PostgreSQL cluster of its own, run as the `postgres` user on a
# local port, with the SQL login as a PostgreSQL superuser, and the stand-in on 127.0.0.1:1433 in the background.
# Run it again: what already runs is left running. `start.sh stop` stops both.
# Settings (environment): SQLSERVER_LOGIN (sa), SQLSERVER_PASSWORD (Telva.Local1), SQLSERVER_PORT (1433),
# SQLSERVER_PG_PORT (5433), SQLSERVER_DATA (/var/lib/postgresql/telvabex-sqlserver).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
login=${SQLSERVER_LOGIN:-sa}
password=${SQLSERVER_PASSWORD:-Telva.Local1}
port=${SQLSERVER_PORT:-1433}
pgport=${SQLSERVER_PG_PORT:-5433}
data=${SQLSERVER_DATA:-/var/lib/postgresql/telvabex-sqlserver}
pidfile=$data/standin.pid
log=$data/standin.log

as_postgres() { if [ "$(id -un)" = postgres ]; then "$@"; else runuser -u postgres -- "$@"; fi; }
pgbin() { ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -1; }

if [ "${1:-}" = stop ]; then
  [ -f "$pidfile" ] && kill "$(cat "$pidfile")" 2>/dev/null || true
  rm -f "$pidfile"
  [ -n "$(pgbin)" ] && [ -f "$data/pg/postmaster.pid" ] && as_postgres "$(pgbin)/pg_ctl" -D "$data/pg" -m fast stop || true
  exit 0
fi

if [ -z "$(pgbin)" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
fi
bin=$(pgbin)
mkdir -p "$data"
chown postgres: "$data" 2>/dev/null || true
if [ ! -f "$data/pg/PG_VERSION" ]; then
  pwfile=$(mktemp); echo "$password" > "$pwfile"; chmod 644 "$pwfile"
  as_postgres "$bin/initdb" -D "$data/pg" -U postgres --auth=scram-sha-256 --pwfile="$pwfile" -E UTF8 --locale=C.UTF-8 >/dev/null
  rm -f "$pwfile"
fi
if ! as_postgres "$bin/pg_ctl" -D "$data/pg" status >/dev/null 2>&1; then
  as_postgres "$bin/pg_ctl" -D "$data/pg" -l "$data/pg.log" -w \
    -o "-p $pgport -k $data -c listen_addresses=127.0.0.1 -c max_connections=300" start >/dev/null
fi
export PGPASSWORD=$password
psql_pg() { as_postgres env PGPASSWORD="$password" "$bin/psql" -h 127.0.0.1 -p "$pgport" -U postgres -d postgres -qtAX "$@"; }
if [ "$(psql_pg -c "SELECT 1 FROM pg_roles WHERE rolname = '$login'")" != 1 ]; then
  psql_pg -c "CREATE ROLE \"$login\" LOGIN SUPERUSER PASSWORD '$password'"
else
  psql_pg -c "ALTER ROLE \"$login\" LOGIN SUPERUSER PASSWORD '$password'"
fi
[ "$(psql_pg -c "SELECT 1 FROM pg_database WHERE datname = 'master'")" = 1 ] || psql_pg -c "CREATE DATABASE master OWNER \"$login\""

if [ -f "$pidfile" ] && kill -0 "$(cat "$pidfile")" 2>/dev/null; then
  echo "SQL Server stand-in already runs on 127.0.0.1:$port (PostgreSQL on 127.0.0.1:$pgport)."
else
  dll=$here/bin/Release/net10.0/SqlServerStandIn.dll
  if [ ! -f "$dll" ] || [ -n "$(find "$here" -name '*.cs' -newer "$dll" -not -path '*/obj/*' | head -1)" ]; then
    dotnet build "$here/SqlServer.csproj" -c Release -clp:NoSummary -v:q >/dev/null
  fi
  nohup dotnet "$dll" --port "$port" --pg-port "$pgport" --log "$data/standin-sql.log" >"$log" 2>&1 &
  echo $! > "$pidfile"
  for _ in $(seq 1 60); do
    (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break
    kill -0 "$(cat "$pidfile")" 2>/dev/null || { cat "$log"; echo "the stand-in did not start" >&2; exit 1; }
    sleep 0.5
  done
  echo "SQL Server stand-in listens on 127.0.0.1:$port (PostgreSQL on 127.0.0.1:$pgport, data in $data)."
fi
echo "Login: $login / $password. Stop both with: bash $0 stop"
