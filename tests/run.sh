#!/bin/bash
# Builds the program and its tests, starts the stand-ins and runs every test under Xvfb.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
OUT="$ROOT/tests/bin/Debug"
bash "$ROOT/stubs/sqlserver/start.sh" mirivik_template fresh
dotnet build "$ROOT/tests/MiriVik.Tests.vbproj" -nologo -v q
mkdir -p "$OUT/partnerdata"
PIDS=$(bash "$ROOT/stubs/partners/start.sh" "$OUT/partnerdata" 18089 12121)
trap 'kill $PIDS 2>/dev/null' EXIT
cd "$OUT"
set +e
rm -f results.xml
export http_proxy=http://127.0.0.1:18089 no_proxy=localhost,127.0.0.1 MONO_IOMAP=all
# A window manager (openbox) on the display, so that minimizing to the tray happens as on a desktop.
xvfb-run -a -s "-screen 0 1024x768x24" bash -c 'openbox >/dev/null 2>&1 & sleep 1; mono xunit.console.exe MiriVik.Tests.dll -noshadow -noappdomain -xml results.xml "$@"' -- "$@"
RC=$?
python3 - <<'PY'
import xml.etree.ElementTree as t
a = t.parse("results.xml").getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $RC
