#!/usr/bin/env bash
# Stand-in for the company's Oracle server: MariaDB on 127.0.0.1, port KIKAMF_DB_PORT (3307), data
# in KIKAMF_DB_DIR (/tmp/kikamf-mariadb). Installs mariadb-server when it is missing, starts the
# server unless it runs, and makes the database KIKAMF anew from src/schema.sql, with the user
# kikamf (password kikamf) that the tests' and the example's connection string names.
set -eu
port=${KIKAMF_DB_PORT:-3307}
dir=${KIKAMF_DB_DIR:-/tmp/kikamf-mariadb}
schema=$(dirname "$0")/../src/schema.sql
export PATH=$PATH:/usr/sbin
if ! command -v mariadbd >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
sql() { mariadb --no-defaults --socket="$dir/sock" "$@"; }
if ! sql -e 'SELECT 1' >/dev/null 2>&1; then
  if [ ! -d "$dir/data/mysql" ]; then
    mkdir -p "$dir/data"
    mariadb-install-db --no-defaults --datadir="$dir/data" --user="$(id -un)" >/dev/null
  fi
  mariadbd --no-defaults --datadir="$dir/data" --socket="$dir/sock" --pid-file="$dir/pid" \
    --bind-address=127.0.0.1 --port="$port" --user="$(id -un)" --character-set-server=utf8mb4 \
    --log-error="$dir/error.log" >/dev/null 2>&1 &
  for _ in $(seq 60); do sql -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 1; done
fi
{
  echo "DROP DATABASE IF EXISTS KIKAMF; CREATE DATABASE KIKAMF CHARACTER SET utf8mb4;"
  echo "CREATE USER IF NOT EXISTS kikamf@'127.0.0.1' IDENTIFIED BY 'kikamf';"
  echo "GRANT ALL ON KIKAMF.* TO kikamf@'127.0.0.1'; USE KIKAMF; SET sql_mode = ORACLE;"
  cat "$schema"
} | sql
echo "MariaDB (Oracle stand-in) ready on 127.0.0.1:$port, database KIKAMF"
