#!/usr/bin/env bash
# Starts the archive's database on this machine: MariaDB with its own data folder, listening on
# 127.0.0.1 only, the database `arhiva` (re)created and loaded from the *.sql files beside this
# script in name order, the account arhiva/arhiva (user group db_owner), and the SQL Server
# stand-in (stubs/SqlServerStandIn) that the program reaches with System.Data.SqlClient.
# Waits until both answer. May be run again at any time: a running MariaDB is kept, the database
# is loaded afresh and the stand-in is rebuilt and restarted. Works as root and as a normal user.
# Env: ARHIVA_DB_PORT (MariaDB, 3307), ARHIVA_TDS_PORT (stand-in, 1433), ARHIVA_DB_DIR (data folder).
set -euo pipefail
export LC_ALL=C
db=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$db/../.." && pwd)
port=${ARHIVA_DB_PORT:-3307}
tds=${ARHIVA_TDS_PORT:-1433}
dir=${ARHIVA_DB_DIR:-/tmp/arhiva-mariadb}
me=$(id -un)
mkdir -p "$dir"
dir=$(cd "$dir" && pwd)
sock=$dir/mariadb.sock
cat >"$dir/my.cnf" <<EOF
[mysqld]
user=$me
datadir=$dir/data
socket=$sock
pid-file=$dir/mariadb.pid
log-error=$dir/mariadb.log
port=$port
bind-address=127.0.0.1
skip-name-resolve
lower_case_table_names=1
character-set-server=utf8mb4
collation-server=utf8mb4_general_ci
max-allowed-packet=1G
EOF
# The administrator is the account of the user running this script, logged in over the socket.
adm=(mariadb --socket="$sock" -u "$me")
answers() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

if ! mariadb-admin --socket="$sock" -u "$me" ping >/dev/null 2>&1; then
  if [ ! -d "$dir/data/mysql" ]; then
    mariadb-install-db --defaults-file="$dir/my.cnf" --skip-test-db >"$dir/install.log" 2>&1 ||
      { cat "$dir/install.log"; exit 1; }
  fi
  setsid mariadbd --defaults-file="$dir/my.cnf" </dev/null >/dev/null 2>&1 &
  for _ in $(seq 60); do
    mariadb-admin --socket="$sock" -u "$me" ping >/dev/null 2>&1 && break
    sleep 0.5
  done
  mariadb-admin --socket="$sock" -u "$me" ping >/dev/null || { tail -20 "$dir/mariadb.log"; exit 1; }
fi

"${adm[@]}" <<'EOF'
DROP DATABASE IF EXISTS arhiva;
CREATE DATABASE arhiva CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'arhiva'@'%';
ALTER USER 'arhiva'@'%' IDENTIFIED BY 'arhiva';
GRANT ALL PRIVILEGES ON *.* TO 'arhiva'@'%' WITH GRANT OPTION;
EOF
for f in "$db"/*.sql; do
  "${adm[@]}" arhiva <"$f" || { echo "start.sh: error loading $f" >&2; exit 1; }
done

# The stand-in: rebuilt, and the one this script started before (its pid is kept) replaced.
dotnet build -c Release "$root/stubs/SqlServerStandIn" -nologo -v q -clp:ErrorsOnly
old=$(cat "$dir/standin.pid" 2>/dev/null || true)
if [ -n "$old" ] && grep -qs SqlServerStandIn "/proc/$old/cmdline" && kill "$old"; then
  for _ in $(seq 40); do answers "$tds" || break; sleep 0.25; done
fi
setsid dotnet "$root/stubs/SqlServerStandIn/bin/Release/net10.0/SqlServerStandIn.dll" \
  --listen "127.0.0.1:$tds" --mariadb "127.0.0.1:$port" </dev/null >"$dir/standin.log" 2>&1 &
pid=$!
echo $pid >"$dir/standin.pid"
for _ in $(seq 120); do answers "$tds" && break; sleep 0.25; done
answers "$tds" && kill -0 $pid 2>/dev/null || { cat "$dir/standin.log"; exit 1; }
echo "MariaDB 127.0.0.1:$port, SQL Server stand-in 127.0.0.1:$tds, database arhiva, data in $dir"
