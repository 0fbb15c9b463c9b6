#!/bin/bash
# Store 2204's MySQL mirror (EntregaAPI, MoventraAPI) on this machine's MariaDB (Debian's
# mariadb-server): starts mariadbd on 127.0.0.1:3306 unless it already answers, then makes the
# databases and tables of mysql-api.sql and the two users that the program's connection strings
# name (Entrega.vb, MovEntra.vb), with mysql_native_password as MySql.Data logs in. Run as root;
# a re-run keeps what is there. stubs/setup.sh points pedidos.example and db.example at 127.0.0.1.
#
# Usage: bash 003_Integracao/db/mariadb.sh [DATADIR]   (default /var/lib/mysql; another DATADIR is
# made when missing and holds the socket and pid, for a server of its own in a network namespace)
set -eu
cd "$(dirname "$0")"
data=${1:-/var/lib/mysql}
run=/run/mysqld
[ $# -gt 0 ] && run=$data
sock=$run/mysqld.sock
if ! mariadb-admin --socket="$sock" ping >/dev/null 2>&1; then
  mkdir -p "$run" "$data"
  chown mysql:mysql "$run" "$data"
  log=${TMPDIR:-/tmp}/mariadb.log
  # The server runs as mysql, which may not write in the caller's TMPDIR.
  [ -d "$data/mysql" ] || TMPDIR=/tmp mariadb-install-db --user=mysql --datadir="$data" --skip-test-db > "$log" 2>&1
  TMPDIR=/tmp nohup mariadbd --user=mysql --datadir="$data" --socket="$sock" --pid-file="$run/mysqld.pid" --bind-address=127.0.0.1 --port=3306 >> "$log" 2>&1 &
  for i in $(seq 60); do mariadb-admin --socket="$sock" ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb --socket="$sock" < mysql-api.sql
mariadb --socket="$sock" <<'SQL'
CREATE USER IF NOT EXISTS 'USUARIO'@'%' IDENTIFIED WITH mysql_native_password USING PASSWORD('SENHA');
GRANT ALL ON BANCO.* TO 'USUARIO'@'%';
CREATE USER IF NOT EXISTS 'appuser'@'%' IDENTIFIED WITH mysql_native_password USING PASSWORD('<password>');
GRANT ALL ON appdb.* TO 'appuser'@'%';
SQL
echo "mariadb.sh: BANCO and appdb ready on 127.0.0.1:3306"
