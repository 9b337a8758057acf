# Settings of the local run (ports on 127.0.0.1 and folders); each may be set beforehand.
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
: "${AO_WEB_PORT:=8080}" "${AO_FCGI_PORT:=9000}" "${AO_TDS_PORT:=14330}" "${AO_SMTP_PORT:=2525}"
# the sender of the mails the programs send (to the mail sink on AO_SMTP_PORT)
: "${AO_SMTP_FROM:=office@example.test}"
: "${AO_DATABASE:=AO2016}" "${AO_DB_USER:=sa}" "${AO_DB_PASSWORD:=sa}"
# the firm's name written into the database on the first start (ol_client.company_name)
: "${AO_COMPANY_NAME:=Example Design Office}"
: "${AO_RUN:=$ROOT/.run}"
# the PostgreSQL cluster (Debian's pg_ctlcluster) and port the SQL Server stand-in works on
: "${AO_PG_CLUSTER:=main}" "${AO_PG_PORT:=5432}"
# the documents, templates and invoices folders the database names (made with the database)
: "${AO_DOCUMENTS:=$ROOT/.run/ArchiOfficeData}"
export AO_WEB_PORT AO_FCGI_PORT AO_TDS_PORT AO_SMTP_PORT AO_SMTP_FROM AO_DATABASE AO_DB_USER AO_DB_PASSWORD AO_COMPANY_NAME AO_RUN AO_DOCUMENTS AO_PG_CLUSTER AO_PG_PORT
export LD_LIBRARY_PATH="$ROOT/stubs/native/lib${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export MONO_IOMAP=all
