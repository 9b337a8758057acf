#!/bin/bash
# Starts everything on 127.0.0.1: PostgreSQL, the SQL Server stand-in, the database (made from
# the shipped scripts on the first start), the mail sink, and the three web applications on
# Mono's FastCGI server behind nginx: 001 at /, 002 at /ReportCenter, 005 at /Admin.
set -e
. "$(dirname "$0")/env.sh"
cd "$ROOT"
mkdir -p "$AO_RUN"
wait_port() { for _ in $(seq 1 120); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0; sleep 0.5; done; echo "port $1 did not open" >&2; return 1; }

# the PostgreSQL cluster behind the stand-in (run/env.sh: AO_PG_CLUSTER, made when missing)
pg_lsclusters -h | awk '{print $2}' | grep -qx "$AO_PG_CLUSTER" || pg_createcluster 15 "$AO_PG_CLUSTER" -p "$AO_PG_PORT" >/dev/null
pg_ctlcluster 15 "$AO_PG_CLUSTER" start 2>/dev/null || true
psql_() { su postgres -c "psql -p $AO_PG_PORT $*"; }
# each signed-in session of 001 keeps its own connection open (Session("cnGlobal")), and each
# connection to the SQL Server stand-in is one PostgreSQL connection: allow more than 100
if [ "$(psql_ "-tAc 'SHOW max_connections'")" -lt 1000 ]; then
    psql_ "-qc 'ALTER SYSTEM SET max_connections = 1000'"
    pg_ctlcluster 15 "$AO_PG_CLUSTER" restart
fi
psql_ "-qc \"ALTER USER postgres PASSWORD 'postgres'\"" >/dev/null

nohup dotnet stubs/TdsServer/bin/Release/net10.0/TdsServer.dll --port "$AO_TDS_PORT" \
    --pg "Host=127.0.0.1;Port=$AO_PG_PORT;Username=postgres;Password=postgres" --user "$AO_DB_USER" --password "$AO_DB_PASSWORD" > "$AO_RUN/tds.log" 2>&1 &
echo $! > "$AO_RUN/tds.pid"
wait_port "$AO_TDS_PORT"

(cd run && mono MakeDatabase.exe "127.0.0.1,$AO_TDS_PORT" "$AO_DATABASE" "$AO_DB_USER" "$AO_DB_PASSWORD" \
    "$ROOT/005_ArchiOfficeAdmin/src/Database_SQLScripts" "$AO_DOCUMENTS" "$AO_COMPANY_NAME") | tee "$AO_RUN/makedb.log"

nohup dotnet stubs/SmtpSink/bin/Release/net10.0/SmtpSink.dll --port "$AO_SMTP_PORT" --dir "$AO_RUN/mail" > "$AO_RUN/smtp.log" 2>&1 &
echo $! > "$AO_RUN/smtp.pid"
wait_port "$AO_SMTP_PORT"

# the settings it starts with reach the programs: the stand-in's port, the database, the mail port
sed -i -e "s/^ServerName=.*/ServerName=127.0.0.1,$AO_TDS_PORT/" -e "s/^InitialCatalog=.*/InitialCatalog=$AO_DATABASE/" {001_ArchiOffice,002_GalnoRix,005_ArchiOfficeAdmin}/src/Setting/AO2016Setting.ini
sed -i "s/key=\"SMTPPort\" value=\"[0-9]*\"/key=\"SMTPPort\" value=\"$AO_SMTP_PORT\"/" 001_ArchiOffice/src/web.config
# and the mail settings the mail code reads from the settings table: the mail sink
PGPASSWORD=postgres psql -h 127.0.0.1 -p "$AO_PG_PORT" -U postgres -d "${AO_DATABASE,,}" -q -v port="$AO_SMTP_PORT" -v from="$AO_SMTP_FROM" <<'SQL'
DELETE FROM aostable WHERE paramname IN ('SMTPOUTGOINGMAILSERVER', 'SMTPPORTNO', 'SMTP_EMAIL_FROM', 'SMTPUSESSL');
INSERT INTO aostable (paramname, paramvalue) VALUES ('SMTPOUTGOINGMAILSERVER', '127.0.0.1'), ('SMTPPORTNO', :'port'), ('SMTP_EMAIL_FROM', :'from'), ('SMTPUSESSL', 'False');
SQL

# the web host stand-in (stubs/WebHost) goes into each web application's bin
[ -f stubs/WebHost/bin/Release/net48/WebHost.dll ] || dotnet build -c Release stubs/WebHost -v q -nologo
for app in 001_ArchiOffice 002_GalnoRix 005_ArchiOfficeAdmin; do
    mkdir -p "$app/src/bin" && cp stubs/WebHost/bin/Release/net48/WebHost.dll "$app/src/bin/"
done

# the FastCGI server runs from a copy beside its settings (run/host.exe.config)
mkdir -p "$AO_RUN/fastcgi"
cp /usr/lib/mono/4.5/fastcgi-mono-server4.exe "$AO_RUN/fastcgi/"
cp run/host.exe.config "$AO_RUN/fastcgi/fastcgi-mono-server4.exe.config"
apps="/:$ROOT/001_ArchiOffice/src,/ReportCenter:$ROOT/002_GalnoRix/src,/Admin:$ROOT/005_ArchiOfficeAdmin/src"
nohup mono "$AO_RUN/fastcgi/fastcgi-mono-server4.exe" /applications="$apps" /socket="tcp:127.0.0.1:$AO_FCGI_PORT" > "$AO_RUN/fastcgi.log" 2>&1 &
echo $! > "$AO_RUN/fastcgi.pid"
wait_port "$AO_FCGI_PORT"

sed -e "s#@RUN@#$AO_RUN#g" -e "s#@ROOT@#$ROOT#g" -e "s#@WEB_PORT@#$AO_WEB_PORT#g" -e "s#@FCGI_PORT@#$AO_FCGI_PORT#g" \
    run/nginx.conf > "$AO_RUN/nginx.conf"
nginx -c "$AO_RUN/nginx.conf"
wait_port "$AO_WEB_PORT"
# the first request starts the application: wait until the login page answers
for _ in $(seq 1 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$AO_WEB_PORT/Default.aspx")" = 200 ] && break
    sleep 1
done
echo "started: http://127.0.0.1:$AO_WEB_PORT/Default.aspx"
