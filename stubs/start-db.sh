#!/usr/bin/env bash
# Stand-in for the Oracle database, which can't be had here: Debian's MariaDB in Oracle mode, on
# 127.0.0.1 port 3307 only, with its own data directory, the database mate, the user h0291ht and
# src/schema.sql loaded. It runs in the background and is left running; a second call does nothing.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
data=${H0291HT_DB_DIR:-/tmp/h0291ht-db}
sock=$data/mariadb.sock
if mariadb-admin --socket="$sock" ping >/dev/null 2>&1; then exit 0; fi
rm -rf "$data" && mkdir -p "$data"
mariadb-install-db --no-defaults --skip-test-db --user=root --datadir="$data/data" >"$data/install.log"
mariadbd --no-defaults --user=root --datadir="$data/data" --socket="$sock" --pid-file="$data/mariadb.pid" \
  --bind-address=127.0.0.1 --port=3307 --sql-mode=ORACLE --lower-case-table-names=1 \
  --character-set-server=utf8mb4 --log-error="$data/error.log" &
for _ in $(seq 60); do
  mariadb-admin --socket="$sock" ping >/dev/null 2>&1 && break
  sleep 0.5
done
mariadb --socket="$sock" -u root <<SQL
CREATE DATABASE mate;
CREATE USER 'h0291ht'@'%' IDENTIFIED BY 'h0291ht';
GRANT ALL ON mate.* TO 'h0291ht'@'%';
SQL
mariadb --socket="$sock" -u root mate <"$root/src/schema.sql"
