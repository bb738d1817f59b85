#!/bin/bash
# Builds the whole solution, then runs every test project under Mono with the xunit console
# runner. The last line reads "N passed, N failed"; the exit code is 0 only when nothing failed.
cd "$(dirname "$0")" || exit 1
export MONO_IOMAP=all
dotnet build Lantarel.sln -nologo -v q -clp:ErrorsOnly || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
mkdir -p TestResults
# Mono's file dialogs (the GHG import test) fail when the home folder has no Desktop.
mkdir -p "$HOME/Desktop"
rm -f TestResults/*.xml
# One X display (Xvfb) for all test projects, on the first free display number.
n=90
while [ -e /tmp/.X$n-lock ] || [ -e /tmp/.X11-unix/X$n ]; do n=$((n + 1)); done
Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 &
xvfb_pid=$!
trap 'kill $xvfb_pid 2>/dev/null' EXIT
export DISPLAY=:$n
for i in $(seq 300); do [ -e /tmp/.X11-unix/X$n ] && break; sleep 0.1; done
# The test projects of the solution, each for at most 15 minutes.
projects=$(grep -o 'tests\\[^"]*\.vbproj' Lantarel.sln | tr '\\' '/')
export TEST_NAMES=$(for proj in $projects; do basename "$proj" .vbproj; done)
for proj in $projects; do
    name=$(basename "$proj" .vbproj)
    timeout 900 mono "$runner" "$(dirname "$proj")/bin/Debug/net48/$name.dll" -noshadow -xml "TestResults/$name.xml"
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
