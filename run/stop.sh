#!/bin/bash
# Stops what run/start.sh started (PostgreSQL keeps running).
. "$(dirname "$0")/env.sh"
[ -f "$AO_RUN/nginx.pid" ] && nginx -c "$AO_RUN/nginx.conf" -s stop 2>/dev/null
for p in fastcgi smtp tds; do
    [ -f "$AO_RUN/$p.pid" ] && kill "$(cat "$AO_RUN/$p.pid")" 2>/dev/null
    rm -f "$AO_RUN/$p.pid"
done
pkill -f "fastcgi-mono-server4.exe.*$AO_FCGI_PORT" 2>/dev/null
true
