#!/usr/bin/env bash
# Creates a project database GS<32 hex> from database/project/*.sql, as the licence library's AAA
# would, and registers it in GsFoundation through PR_OnItemNewd.
# Usage: create-project.sh "<project name>" [user (admin)] [norm library RationSort (1)]
# Prints the database name. MariaDB is reached like stubs/SqlServer/start.sh does
# (WATERCOST_DATA, WATERCOST_MARIADB_SOCKET); GsFoundation must already be loaded.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/../.." && pwd)"
name="${1:?usage: create-project.sh <project name> [user] [ration sort]}"
user="${2:-admin}"
sort="${3:-1}"
[[ "$sort" =~ ^[0-9]+$ ]] || { echo "ration sort must be a number" >&2; exit 2; }
export WATERCOST_DATA="${WATERCOST_DATA:-$root/.data}"
sock="${WATERCOST_MARIADB_SOCKET:-$WATERCOST_DATA/mariadb.sock}"
client=(mariadb --no-defaults --socket="$sock" -u "${WATERCOST_MARIADB_USER:-$(id -un)}" --default-character-set=utf8mb4)
sqlq() { printf "%s" "$1" | sed "s/'/''/g"; }

hex="$(cat /proc/sys/kernel/random/uuid | tr -d '-' | tr 'A-F' 'a-f')"
db="GS$hex"
lower="gs$hex"
"${client[@]}" -e "CREATE DATABASE \`$lower\`"
for f in "$root"/database/project/*.sql; do
  awk 'BEGIN{print "DELIMITER $$GO$$"} /^[ \t]*[Gg][Oo][ \t]*\r?$/{print "$$GO$$"; next} {print} END{print "$$GO$$"}' "$f" \
    | "${client[@]}" "$lower" || { "${client[@]}" -e "DROP DATABASE \`$lower\`"; echo "failed in $f" >&2; exit 1; }
done
"${client[@]}" "$lower" -e "UPDATE ItemSetup SET ItemName = '$(sqlq "$name")';
  INSERT INTO ItemUser (UserName, Ability) VALUES ('$(sqlq "$user")', 2147483647);
  CALL gsfoundation.PR_OnItemNewd($sort, '$db');"
echo "$db"
