#!/usr/bin/env bash
# Database for the ODBC test of tests/Data.Tests: installs unixODBC and Debian's PostgreSQL ODBC driver
# where missing, starts a throwaway PostgreSQL cluster on 127.0.0.1 and creates the test table.
# The ODBC connection string goes to $SOLBELIA_PG_DIR/odbc.connection, where the test reads it, and is
# printed as an export line:   eval "$(tests/Data.Tests/pg-odbc.sh)"
# Stop the cluster:            tests/Data.Tests/pg-odbc.sh stop
set -eu

PORT="${SOLBELIA_PG_PORT:-54329}"
DIR="${SOLBELIA_PG_DIR:-/tmp/solbelia-data-tests-pg}"
BIN="${SOLBELIA_PG_BIN:-/usr/local/bin}"
DB=solbelia_test
USER_NAME=solbelia
PASSWORD=solbelia

log() { echo "pg-odbc: $*" >&2; }

# postgres does not run as root: the cluster then belongs to the postgres account.
if [ "$(id -u)" = 0 ]; then
  id postgres >/dev/null 2>&1 || useradd --system --no-create-home postgres
  as_owner() { runuser -u postgres -- "$@"; }
  OWNER=postgres
else
  as_owner() { "$@"; }
  OWNER="$(id -un)"
fi

if [ "${1:-}" = stop ]; then
  [ -d "$DIR/data" ] && as_owner "$BIN/pg_ctl" -D "$DIR/data" -m fast stop >&2 || true
  exit 0
fi

if ! command -v odbcinst >/dev/null 2>&1 || ! odbcinst -q -d -n "PostgreSQL Unicode" >/dev/null 2>&1 \
   || ! command -v psql >/dev/null 2>&1; then
  log "installing unixodbc, odbc-postgresql, postgresql-client"
  apt-get update >&2 && apt-get install -y unixodbc odbc-postgresql postgresql-client >&2
fi
if ! odbcinst -q -d -n "PostgreSQL Unicode" >/dev/null 2>&1; then
  odbcinst -i -d -f /usr/share/psqlodbc/odbcinst.ini.template >&2
fi

mkdir -p "$DIR"
chown "$OWNER" "$DIR"
if [ ! -f "$DIR/data/PG_VERSION" ]; then
  log "initdb in $DIR/data"
  echo "$PASSWORD" > "$DIR/pwfile"
  chown "$OWNER" "$DIR/pwfile"
  as_owner "$BIN/initdb" -D "$DIR/data" -U "$USER_NAME" --pwfile="$DIR/pwfile" \
    --auth-local=trust --auth-host=scram-sha-256 -E UTF8 --locale=C >&2
  rm -f "$DIR/pwfile"
fi
if ! as_owner "$BIN/pg_ctl" -D "$DIR/data" status >/dev/null 2>&1; then
  log "starting PostgreSQL on 127.0.0.1:$PORT"
  as_owner "$BIN/pg_ctl" -D "$DIR/data" -l "$DIR/server.log" -w \
    -o "-p $PORT -c listen_addresses=127.0.0.1 -k $DIR" start >&2
fi

export PGPASSWORD="$PASSWORD" PGOPTIONS="-c client_min_messages=warning"
psql_do() { psql -h 127.0.0.1 -p "$PORT" -U "$USER_NAME" -v ON_ERROR_STOP=1 -q "$@" >&2; }
if ! psql -h 127.0.0.1 -p "$PORT" -U "$USER_NAME" -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname='$DB'" | grep -q 1; then
  psql_do -d postgres -c "CREATE DATABASE $DB"
fi
psql_do -d "$DB" <<'SQL'
DROP TABLE IF EXISTS parts;
CREATE TABLE parts (id integer PRIMARY KEY, name varchar(40) NOT NULL, material varchar(40) NOT NULL);
INSERT INTO parts VALUES (1, 'Bracket', 'Steel'), (2, 'Cover', 'Aluminium'), (3, 'Hinge', 'Steel');
SQL

CONNECTION="Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=$PORT;Database=$DB;Uid=$USER_NAME;Pwd=$PASSWORD;"
echo "$CONNECTION" > "$DIR/odbc.connection"
chmod 644 "$DIR/odbc.connection"
log "ready: $DIR/odbc.connection"
echo "export SOLBELIA_TEST_ODBC='$CONNECTION'"
