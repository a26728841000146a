#!/usr/bin/env bash
# Installs what is missing, starts MariaDB with the schema, builds the page and serves it on 127.0.0.1:8080.
set -e
cd "$(dirname "$0")"
missing=""
for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server; do
    dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $missing
fi

service mariadb start
mariadb -e "CREATE DATABASE IF NOT EXISTS inventory;
    CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory';
    GRANT ALL ON inventory.* TO 'inventory'@'localhost';"
mariadb inventory < db/schema.sql

dotnet build src/App.vbproj -nologo -v q

pkill -f fastcgi-mono-server4 || true
[ -f /tmp/inventory-nginx.pid ] && kill "$(cat /tmp/inventory-nginx.pid)" 2>/dev/null || true
sleep 1
MONO_IOMAP=all setsid fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9000 \
    > /tmp/inventory-fastcgi.log 2>&1 < /dev/null &
nginx -c "$PWD/nginx.conf"
url="http://127.0.0.1:8080/SearchDocument.aspx?documentTypeID=1&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=PurchaseDocument_New"
for i in $(seq 60); do curl -sf -o /dev/null "$url" && break; sleep 1; done
echo "$url"
