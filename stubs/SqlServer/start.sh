#!/usr/bin/env bash
# Stand-in for SQL Server (TDS) over MariaDB: starts a private MariaDB server and the TDS stand-in.
# Settings (environment): WATERCOST_DATA (data folder, default .data/ under the repo root),
# WATERCOST_MARIADB_PORT (3307), WATERCOST_SQL_PORT (1433), WATERCOST_SA_PASSWORD (watercost).
set -e
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/../.." && pwd)"
export WATERCOST_DATA="${WATERCOST_DATA:-$root/.data}"
export WATERCOST_MARIADB_PORT="${WATERCOST_MARIADB_PORT:-3307}"
export WATERCOST_SQL_PORT="${WATERCOST_SQL_PORT:-1433}"
pw="${WATERCOST_SA_PASSWORD:-watercost}"
D="$WATERCOST_DATA"; mkdir -p "$D/files" "$D/tmp"
export WATERCOST_MARIADB_SOCKET="$D/mariadb.sock"
alive() { [ -f "$1" ] && kill -0 "$(cat "$1")" 2>/dev/null; }
userarg=(); [ "$(id -u)" = 0 ] && userarg=(--user=root)
client=(mariadb --no-defaults --socket="$WATERCOST_MARIADB_SOCKET" -u "$(id -un)")

if ! alive "$D/mariadb.pid"; then
  if [ ! -d "$D/mariadb/mysql" ]; then
    mariadb-install-db --no-defaults "${userarg[@]}" --datadir="$D/mariadb" --skip-test-db \
      --auth-root-authentication-method=socket >"$D/install.log" 2>&1
  fi
  mariadbd --no-defaults "${userarg[@]}" --datadir="$D/mariadb" --socket="$WATERCOST_MARIADB_SOCKET" \
    --pid-file="$D/mariadb.pid" --tmpdir="$D/tmp" --log-error="$D/mariadb.err" --port="$WATERCOST_MARIADB_PORT" \
    --skip-networking=0 --bind-address=127.0.0.1 --lower_case_table_names=1 --sql_mode=MSSQL \
    --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
    --log-bin-trust-function-creators=1 --max-allowed-packet=256M >/dev/null 2>&1 &
  for i in $(seq 1 60); do "${client[@]}" -e "SELECT 1" >/dev/null 2>&1 && break; sleep 0.5; done
  "${client[@]}" -e "SELECT 1" >/dev/null
fi
"${client[@]}" <<SQL
CREATE USER IF NOT EXISTS 'sa'@'localhost' IDENTIFIED BY '$pw';
CREATE USER IF NOT EXISTS 'sa'@'127.0.0.1' IDENTIFIED BY '$pw';
GRANT ALL PRIVILEGES ON *.* TO 'sa'@'localhost' WITH GRANT OPTION;
GRANT ALL PRIVILEGES ON *.* TO 'sa'@'127.0.0.1' WITH GRANT OPTION;
CREATE DATABASE IF NOT EXISTS tds;
CREATE TABLE IF NOT EXISTS tds.files (db varchar(64) NOT NULL PRIMARY KEY, filename varchar(1000) NOT NULL);
CREATE FUNCTION IF NOT EXISTS tds.tobit(x int) RETURNS bit(1) DETERMINISTIC RETURN x <> 0;
SQL

if ! alive "$D/sqlserver.pid"; then
  dll="$here/bin/SqlServer.dll"
  if [ ! -f "$dll" ] || [ -n "$(find "$here" -name '*.cs' -newer "$dll" -print -quit)" ]; then
    dotnet build "$here/SqlServer.csproj" -nologo -v q -clp:ErrorsOnly >/dev/null
  fi
  nohup dotnet "$dll" >>"$D/sqlserver.log" 2>&1 &
  echo $! >"$D/sqlserver.pid"
  for i in $(seq 1 60); do (exec 3<>/dev/tcp/127.0.0.1/$WATERCOST_SQL_PORT) 2>/dev/null && break; sleep 0.5; done
  (exec 3<>/dev/tcp/127.0.0.1/$WATERCOST_SQL_PORT) 2>/dev/null || { echo "SQL Server stand-in did not start (see $D/sqlserver.log)"; exit 1; }
fi
echo "SQL Server stand-in on 127.0.0.1:$WATERCOST_SQL_PORT, MariaDB on 127.0.0.1:$WATERCOST_MARIADB_PORT (data: $D)"
