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
