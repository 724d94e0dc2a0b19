#!/bin/bash
# Starts the transfer-with-cost page on 127.0.0.1: installs the Debian packages it needs, builds,
# creates the database from src/App_Data/schema.sql and stubs/sample.sql, and starts MariaDB,
# the Mono FastCGI host and nginx. PORT (default 8080) is the web port.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}

if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v mariadb >/dev/null || ! command -v mcs >/dev/null || ! command -v curl >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mono-fastcgi-server4 nginx-light mariadb-server curl >/dev/null
fi

dotnet build src/App.vbproj -nologo -v q

service mariadb start >/dev/null
mariadb <<SQL
DROP DATABASE IF EXISTS pos_inventory;
CREATE DATABASE pos_inventory CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
GRANT ALL ON pos_inventory.* TO 'pos'@'localhost';
GRANT ALL ON pos_inventory.* TO 'pos'@'127.0.0.1';
SQL
mariadb pos_inventory < src/App_Data/schema.sql
mariadb pos_inventory < stubs/sample.sql

[ -f /tmp/pos-fastcgi.pid ] && kill "$(cat /tmp/pos-fastcgi.pid)" 2>/dev/null || true
[ -f /tmp/pos-nginx.pid ] && nginx -c /tmp/pos-nginx.conf -s stop 2>/dev/null || true
sleep 1
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:$FCGI_PORT > /tmp/pos-fastcgi.log 2>&1 &
echo $! > /tmp/pos-fastcgi.pid
cat > /tmp/pos-nginx.conf <<CONF
pid /tmp/pos-nginx.pid;
error_log /tmp/pos-nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$PORT;
    root $ROOT/src;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c /tmp/pos-nginx.conf

for i in $(seq 1 60); do
  curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$PORT/login.aspx" 2>/dev/null | grep -q 200 && break
  sleep 2
done
echo "Page: http://127.0.0.1:$PORT/TransferWithCostDocument.aspx?LangID=1&StaffID=1&StaffRoleID=1&DocumentTypeID=46&RequestDocumentTypeID=17&InvenID=1"
echo "Sign in at http://127.0.0.1:$PORT/login.aspx as manager / manager1 (LangID=2 for Thai)"
