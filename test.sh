#!/bin/bash
# Builds the whole solution, then runs every test project under Mono with the xunit console
# runner. The last line reads "N passed, N failed"; the exit code is 0 only when nothing failed.
cd "$(dirname "$0")" || exit 1
export MONO_IOMAP=all
dotnet build Lantarel.sln -nologo -v q -clp:ErrorsOnly || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
mkdir -p TestResults
rm -f TestResults/*.xml
# The test projects of the solution; each runs under its own X display, for at most 15 minutes.
projects=$(grep -o 'tests\\[^"]*\.vbproj' Lantarel.sln | tr '\\' '/')
export TEST_NAMES=$(for proj in $projects; do basename "$proj" .vbproj; done)
for proj in $projects; do
    name=$(basename "$proj" .vbproj)
    timeout 900 xvfb-run -a mono "$runner" "$(dirname "$proj")/bin/Debug/net48/$name.dll" -noshadow -xml "TestResults/$name.xml"
done
python3 - <<'PY'
import os, sys, xml.etree.ElementTree as ET
passed = failed = 0
for name in os.environ['TEST_NAMES'].split():
    f = f'TestResults/{name}.xml'
    if not os.path.exists(f):
        print(f'{name}: no results (crashed or timed out)')
        failed += 1
        continue
    for a in ET.parse(f).getroot().iter('assembly'):
        passed += int(a.get('passed', 0))
        failed += int(a.get('failed', 0)) + int(a.get('errors', 0))
print(f'{passed} passed, {failed} failed')
sys.exit(1 if failed else 0)
PY
