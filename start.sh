#!/bin/bash
# Builds the page and starts the report on 127.0.0.1: MariaDB with the schema and the sample data loaded,
# fastcgi-mono-server4 behind nginx. Everything it runs keeps its files in .run/. "bash start.sh stop" stops it.
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
RUN="$ROOT/.run"
URL="http://127.0.0.1:8080/InOutStockReport.aspx?LangID=1&StaffID=1&StaffRoleID=1&InvenID=1"

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null || true
    [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    [ -S "$RUN/mysql.sock" ] && mariadb-admin --socket="$RUN/mysql.sock" -uroot shutdown 2>/dev/null || true
    rm -f "$RUN/fastcgi.pid"
}
stop
[ "${1:-}" = stop ] && exit 0
mkdir -p "$RUN/nginx"
dotnet build "$ROOT/src/App.vbproj" -nologo -v q

[ -d "$RUN/mysql" ] || mysql_install_db --user=root --datadir="$RUN/mysql" >"$RUN/mysql_install.log"
mariadbd --user=root --datadir="$RUN/mysql" --socket="$RUN/mysql.sock" --port=3306 --bind-address=127.0.0.1 >"$RUN/mysql.log" 2>&1 &
for _ in $(seq 60); do mariadb-admin --socket="$RUN/mysql.sock" -uroot ping >/dev/null 2>&1 && break; sleep 1; done
mariadb --socket="$RUN/mysql.sock" -uroot <<SQL
DROP DATABASE IF EXISTS posinventory;
CREATE DATABASE posinventory CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'posreport'@'localhost' IDENTIFIED BY 'posreport';
CREATE USER IF NOT EXISTS 'posreport'@'%' IDENTIFIED BY 'posreport';
GRANT ALL ON posinventory.* TO 'posreport'@'localhost';
GRANT ALL ON posinventory.* TO 'posreport'@'%';
USE posinventory;
SOURCE $ROOT/db/schema.sql;
SOURCE $ROOT/db/sample.sql;
SQL

MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<CONF
user root;
pid $RUN/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
    access_log off;
    client_max_body_size 64m;
    client_body_temp_path $RUN/nginx/body;
    fastcgi_temp_path $RUN/nginx/fastcgi;
    proxy_temp_path $RUN/nginx/proxy;
    uwsgi_temp_path $RUN/nginx/uwsgi;
    scgi_temp_path $RUN/nginx/scgi;
    server {
        listen 127.0.0.1:8080;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
nginx -c "$RUN/nginx.conf"
for _ in $(seq 120); do curl -sf -o /dev/null "$URL" && break; sleep 1; done
curl -sf -o /dev/null "$URL" || { echo "the report did not start: see $RUN" >&2; exit 1; }
echo "$URL"
