#!/bin/bash
# Starts the stand-ins that the tests and the program need, and can be run again while they run:
#   MariaDB on 127.0.0.1:3306 (the real store; databases talvedex and fentevio, user netlib),
#   stubs/SqlServer on 127.0.0.1:1433 (SQL Server stand-in, TDS in front of MariaDB),
#   stubs/SyncServer on 127.0.0.1:8099 (stand-in for the remote server).
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
LOGS="$ROOT/stubs/logs"
mkdir -p "$LOGS"

port_open() { (echo > "/dev/tcp/127.0.0.1/$1") > /dev/null 2>&1; }
wait_port() {
  for _ in $(seq 1 120); do port_open "$1" && return 0; sleep 0.5; done
  echo "port $1 did not open" >&2; return 1
}

if ! port_open 3306; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld 2>/dev/null || true
  (exec nohup mysqld_safe --bind-address=127.0.0.1 --port=3306 > "$LOGS/mariadb.log" 2>&1 < /dev/null &)
  wait_port 3306
fi
for _ in $(seq 1 60); do mysqladmin -uroot ping > /dev/null 2>&1 && break; sleep 0.5; done

mysql -uroot <<'SQL'
CREATE USER IF NOT EXISTS 'netlib'@'127.0.0.1' IDENTIFIED BY 'netlib';
CREATE USER IF NOT EXISTS 'netlib'@'localhost' IDENTIFIED BY 'netlib';
GRANT ALL PRIVILEGES ON *.* TO 'netlib'@'127.0.0.1' WITH GRANT OPTION;
GRANT ALL PRIVILEGES ON *.* TO 'netlib'@'localhost' WITH GRANT OPTION;
CREATE DATABASE IF NOT EXISTS talvedex;
CREATE DATABASE IF NOT EXISTS fentevio;
SQL
for part in 002_talvedexBRIBELIO:talvedex 003_FenteVio:fentevio; do
  schema="$ROOT/${part%%:*}/db/schema.sql"
  [ -f "$schema" ] && mysql -uroot "${part##*:}" < "$schema"
done

start_server() { # folder port
  local dir="$ROOT/stubs/$1"
  [ -d "$dir" ] || return 0
  port_open "$2" && return 0
  dotnet build "$dir" -c Release -o "$dir/bin/out" > "$LOGS/$1.build.log" 2>&1 || { cat "$LOGS/$1.build.log"; exit 1; }
  (cd "$dir" && exec nohup dotnet "bin/out/$1.dll" > "$LOGS/$1.log" 2>&1 < /dev/null &)
  wait_port "$2" || { cat "$LOGS/$1.log"; exit 1; }
}
start_server SqlServer 1433
start_server SyncServer 8099
echo "stand-ins running"
