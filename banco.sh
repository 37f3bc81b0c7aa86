#!/usr/bin/env bash
# Starts a PostgreSQL cluster of the project's own on 127.0.0.1, port 55432 (the sample settings'),
# and creates in it the data server's database and the backup database from src/*.sql. Where the
# cluster or a database is there already, it is left as it is.
set -euo pipefail
cd "$(dirname "$0")"
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
DIR=${BANCO_DIR:-/tmp/backupdinamico-pg}
como_dono() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -f "$DIR/PG_VERSION" ]; then
  mkdir -p "$DIR"
  [ "$(id -u)" = 0 ] && chown postgres "$DIR"
  como_dono "$PGBIN/initdb" -D "$DIR" -U sellerio --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
fi
if ! como_dono "$PGBIN/pg_ctl" -D "$DIR" status >/dev/null; then
  como_dono "$PGBIN/pg_ctl" -D "$DIR" -l "$DIR/log" -w start -o "-c listen_addresses=127.0.0.1 -p 55432 -k $DIR" >/dev/null
fi
sql() { psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p 55432 -U sellerio "$@"; }
for banco in sellerionet sellerionet_backup; do
  if [ -z "$(sql -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$banco'")" ]; then
    sql -d postgres -c "CREATE DATABASE $banco"
    sql -d "$banco" -f src/Tabelas.sql
    [ "$banco" = sellerionet ] && sql -d "$banco" -f src/Erros.sql
  fi
done
echo "PostgreSQL on 127.0.0.1:55432 with the databases sellerionet and sellerionet_backup"
