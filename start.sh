#!/bin/bash
# Starts MiriVik here with its stand-ins: PostgreSQL behind the SQL Server stand-in (database
# mirivik, user mirivik, password mirivik on localhost). Under Xvfb when there is no display.
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
bash "$ROOT/stubs/sqlserver/start.sh" mirivik
dotnet build "$ROOT/src/MiriVik.vbproj" -nologo -v q
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then exec mono "$ROOT/src/bin/Debug/MiriVik.exe"; fi
exec xvfb-run -a -s "-screen 0 1024x768x24" mono "$ROOT/src/bin/Debug/MiriVik.exe"
