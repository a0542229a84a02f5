#!/usr/bin/env bash
# Builds the site and starts it on loopback: MariaDB, the FastCGI server on src/, and nginx.
set -e
cd "$(dirname "$0")"
HTTP_PORT=${HTTP_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}

dotnet build src/App.vbproj -nologo -v q

service mariadb start > /dev/null
mariadb -e "CREATE DATABASE IF NOT EXISTS cas; CREATE USER IF NOT EXISTS 'cas'@'localhost' IDENTIFIED BY 'cas';
            GRANT ALL ON cas.* TO 'cas'@'localhost';"
mariadb cas < db/schema.sql

# A server from an earlier start is stopped, and its port is free once its closed connections are.
pkill -f "fastcgi-mono-server4.exe" && while pgrep -f "fastcgi-mono-server4.exe" > /dev/null; do sleep 0.5; done
while ss -Htan state time-wait "( sport = :$FCGI_PORT )" | grep -q .; do sleep 1; done
nginx -p "$PWD/" -c /tmp/opdesk-nginx.conf -s stop 2> /dev/null || true
PATH="$PWD/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$PWD/src" \
    /socket=tcp:127.0.0.1:$FCGI_PORT > /tmp/opdesk-fastcgi.log 2>&1 &
sed "s/HTTP_PORT/$HTTP_PORT/; s/FCGI_PORT/$FCGI_PORT/" nginx.conf > /tmp/opdesk-nginx.conf
sleep 1
nginx -p "$PWD/" -c /tmp/opdesk-nginx.conf

# The first request compiles the pages, which takes some seconds.
for i in $(seq 120); do
    curl -sf -o /dev/null "http://127.0.0.1:$HTTP_PORT/Login.aspx" && break
    [ "$i" = 120 ] && { echo "The site did not answer: see /tmp/opdesk-fastcgi.log" >&2; exit 1; }
    sleep 1
done
echo "Open http://127.0.0.1:$HTTP_PORT/Login.aspx"
