#!/bin/bash
# Builds every part, the stand-ins in stubs/ and the tests.
set -e
. "$(dirname "$0")/env.sh"
cd "$ROOT"
stubs/native/build.sh
dotnet build -c Release stubs/TdsServer -v q -nologo
dotnet build -c Release stubs/SmtpSink -v q -nologo
dotnet build -c Release stubs/WebHost -v q -nologo
dotnet build AO.sln -v q -nologo -clp:ErrorsOnly
mcs -nologo -out:"$ROOT/run/MakeDatabase.exe" -r:System.Data -r:"$ROOT/006_MLibCommon/src/bin/Debug/net48/_MLibCommon.dll" run/MakeDatabase.cs
cp 006_MLibCommon/src/bin/Debug/net48/_MLibCommon.dll run/
cp run/host.exe.config run/MakeDatabase.exe.config
# jQuery and jQuery UI (package.json) where 001's pages load them: Scripts/ (Scripts/ArchiOffice.js writes the tags)
npm ci --no-audit --no-fund --silent
cp node_modules/jquery/dist/jquery.js node_modules/jquery-ui/dist/jquery-ui.js node_modules/jquery-ui/dist/themes/base/jquery-ui.css 001_ArchiOffice/src/Scripts/
rm -rf 001_ArchiOffice/src/Scripts/images && cp -r node_modules/jquery-ui/dist/themes/base/images 001_ArchiOffice/src/Scripts/
