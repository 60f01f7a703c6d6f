#!/usr/bin/env bash
# Starts MariaDB with the schema, builds the site and serves it on http://127.0.0.1:8080/
# (fastcgi-mono-server4 behind nginx, stubs/ first on PATH for vbnc, MONO_IOMAP=all).
set -eu
root=$(cd "$(dirname "$0")" && pwd)
if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe </dev/null >/tmp/inventory-mariadb.log 2>&1 &)
  for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql <<'SQL'
CREATE DATABASE IF NOT EXISTS inventory CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory';
CREATE USER IF NOT EXISTS 'inventory'@'127.0.0.1' IDENTIFIED BY 'inventory';
GRANT ALL ON `inventory%`.* TO 'inventory'@'localhost';
GRANT ALL ON `inventory%`.* TO 'inventory'@'127.0.0.1';
SQL
mysql inventory < "$root/src/App_Data/schema.sql"
dotnet build "$root/src/App.vbproj" -v q -nologo
cat > /tmp/inventory-nginx.conf <<CONF
pid /tmp/inventory-nginx.pid;
error_log /tmp/inventory-nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $root/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
pkill -f fastcgi-mono-server4 || true
nginx -c /tmp/inventory-nginx.conf -s stop 2>/dev/null || true
sleep 1
(cd "$root/src"; MONO_IOMAP=all PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 </dev/null >/tmp/inventory-mono.log 2>&1 &)
nginx -c /tmp/inventory-nginx.conf
for i in $(seq 120); do curl -sf -o /dev/null 127.0.0.1:8080/SearchTranferOrRequestDocument.aspx && break; sleep 1; done
echo "site: http://127.0.0.1:8080/SearchTranferOrRequestDocument.aspx"
