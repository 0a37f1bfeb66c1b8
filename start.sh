#!/bin/bash
# Starts MiriVik here with its stand-ins: PostgreSQL behind the SQL Server stand-in (database
# mirivik, user mirivik, password mirivik on localhost), the partner stand-in as the HTTP proxy on
# 127.0.0.1:8089 and the FTP server on 127.0.0.1:2121. Under Xvfb when there is no display.
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
DATA="$ROOT/stubs/partners/data"
bash "$ROOT/stubs/sqlserver/start.sh" mirivik
dotnet build "$ROOT/src/MiriVik.vbproj" -nologo -v q
mkdir -p "$DATA"
PIDS=$(bash "$ROOT/stubs/partners/start.sh" "$DATA" 8089 2121)
trap 'kill $PIDS 2>/dev/null' EXIT
export MONO_IOMAP=all http_proxy=http://127.0.0.1:8089 no_proxy=localhost,127.0.0.1
# Microsoft Sans Serif drawn as the metric-compatible Liberation Sans, so the controls keep the designer's size.
export FONTCONFIG_FILE="$ROOT/stubs/mono/fonts.conf"
if [ -n "$DISPLAY" ]; then mono "$ROOT/src/bin/Debug/MiriVik.exe"; else xvfb-run -a -s "-screen 0 1024x768x24" mono "$ROOT/src/bin/Debug/MiriVik.exe"; fi
