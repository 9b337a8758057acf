#!/bin/bash
# Stops what run/start.sh started (PostgreSQL keeps running) and waits until their ports are free.
. "$(dirname "$0")/env.sh"
[ -f "$AO_RUN/nginx.pid" ] && nginx -c "$AO_RUN/nginx.conf" -s stop 2>/dev/null
for p in fastcgi smtp tds; do
    [ -f "$AO_RUN/$p.pid" ] && kill "$(cat "$AO_RUN/$p.pid")" 2>/dev/null
    rm -f "$AO_RUN/$p.pid"
done
pkill -f "fastcgi-mono-server4.exe.*$AO_FCGI_PORT" 2>/dev/null
for port in "$AO_WEB_PORT" "$AO_FCGI_PORT" "$AO_SMTP_PORT"; do
    for _ in $(seq 1 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null || break; sleep 0.2; done
done
true
