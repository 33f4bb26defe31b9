#!/bin/bash
# Stand-in for the Optima company database, written for this project: starts a throwaway
# PostgreSQL 15 server on 127.0.0.1:${OPTIMA_PORT:-54329} (trust auth, user postgres) in a
# temporary folder and (re)loads cdn_firma.sql into database cdn_firma. If a server already
# answers on that port, it only (re)loads the file. Stop it with: pg_ctl -D <folder> stop
set -euo pipefail
PORT=${OPTIMA_PORT:-54329}
# Debian's package keeps the server tools out of PATH.
PATH="$PATH:$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | tail -n 1)"
SQL="$(cd "$(dirname "$0")" && pwd)/cdn_firma.sql"
PSQL=(psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PORT" -U postgres)
export PGCLIENTENCODING=UTF8

# The server refuses to run as root: as root, run its tools as postgres.
jako_postgres() {
  if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

if pg_isready -q -h 127.0.0.1 -p "$PORT"; then
  DANE=$("${PSQL[@]}" -At -d postgres -c 'SHOW data_directory')
  echo "Serwer PostgreSQL już działa na porcie $PORT (dane: $DANE)"
else
  DANE=$(mktemp -d /tmp/optima_pg.XXXXXX)
  [ "$(id -u)" = 0 ] && chown postgres: "$DANE"
  jako_postgres initdb -D "$DANE" -U postgres -A trust -E UTF8 --no-locale >/dev/null
  cat >>"$DANE/postgresql.conf" <<EOF
listen_addresses = '127.0.0.1'
port = $PORT
unix_socket_directories = '$DANE'
fsync = off
EOF
  jako_postgres pg_ctl -D "$DANE" -l "$DANE/serwer.log" -w start >/dev/null
  echo "Uruchomiono PostgreSQL na 127.0.0.1:$PORT (dane: $DANE, log: $DANE/serwer.log)"
fi

if [ -z "$("${PSQL[@]}" -At -d postgres -c "SELECT 1 FROM pg_database WHERE datname = 'cdn_firma'")" ]; then
  "${PSQL[@]}" -d postgres -c 'CREATE DATABASE cdn_firma'
fi
PGOPTIONS='-c client_min_messages=warning' "${PSQL[@]}" -d cdn_firma -f "$SQL"
echo "Załadowano $SQL do bazy cdn_firma."
