#!/usr/bin/env bash
# Starts MariaDB, loads schema.sql, builds the site and serves it with fastcgi-mono-server4
# behind nginx on 127.0.0.1:8080. Running it again restarts the two servers.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p .run

mysqladmin ping >/dev/null 2>&1 || service mariadb start
mysql <<'SQL'
CREATE DATABASE IF NOT EXISTS pos;
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';
SQL
mysql pos < schema.sql

dotnet build src/ManageReasonText.vbproj

[ -f .run/nginx.pid ] && kill "$(cat .run/nginx.pid)" 2>/dev/null || true
pkill -f 'fastcgi-mono-server4.*tcp:127.0.0.1:9001' || true
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9001 >.run/fastcgi.log 2>&1 &
nginx -p "$PWD/" -c "$PWD/nginx.conf"

for _ in $(seq 60); do
  curl -sf -o /dev/null http://127.0.0.1:8080/Default.aspx && break
  sleep 1
done
echo http://127.0.0.1:8080/Preferences/ReasonText.aspx
