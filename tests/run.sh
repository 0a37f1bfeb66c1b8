#!/bin/bash
# Builds the program and its tests, starts the stand-ins and runs every test under Xvfb.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
bash "$ROOT/stubs/sqlserver/start.sh" mirivik_template
dotnet build "$ROOT/tests/MiriVik.Tests.vbproj" -nologo -v q
cd "$ROOT/tests/bin/Debug"
set +e
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1024x768x24" mono xunit.console.exe MiriVik.Tests.dll -noshadow -noappdomain -xml results.xml
RC=$?
python3 - <<'PY'
import xml.etree.ElementTree as t
a = t.parse("results.xml").getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $RC
