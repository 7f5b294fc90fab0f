#!/bin/bash
# Installs what is missing, starts MariaDB, creates the database on a first run, builds, and
# serves the site on http://127.0.0.1:8080/ (nginx in front of fastcgi-mono-server4).
set -e
cd "$(dirname "$0")"
missing=""
for package in mono-devel mono-fastcgi-server4 nginx-light mariadb-server; do
    dpkg -s $package >/dev/null 2>&1 || missing="$missing $package"
done
if [ -n "$missing" ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
fi
service mariadb start
if ! mysql -e "USE promotion" 2>/dev/null; then
    mysql -e "CREATE DATABASE promotion CHARACTER SET utf8mb4;
        CREATE USER IF NOT EXISTS 'promotion'@'127.0.0.1' IDENTIFIED BY 'promotion';
        GRANT ALL ON promotion.* TO 'promotion'@'127.0.0.1';"
    mysql promotion < src/App_Data/schema.sql
fi
dotnet build src
pkill -f fastcgi-mono-server4 || true
[ -f /tmp/promotion-nginx.pid ] && nginx -p "$PWD" -c nginx.conf -s stop || true
sleep 1
MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 \
    </dev/null >/tmp/promotion-fastcgi.log 2>&1 &
nginx -p "$PWD" -c nginx.conf
for try in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && exit 0
    sleep 1
done
echo "the site did not answer on 127.0.0.1:8080" >&2
exit 1
