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
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
    name=$(basename "$dll" .dll)
    xvfb-run -a mono "$runner" "$dll" -noshadow -xml "TestResults/$name.xml"
done
python3 - <<'PY'
import glob, sys, xml.etree.ElementTree as ET
passed = failed = 0
for f in glob.glob('TestResults/*.xml'):
    for a in ET.parse(f).getroot().iter('assembly'):
        passed += int(a.get('passed', 0))
        failed += int(a.get('failed', 0)) + int(a.get('errors', 0))
print(f'{passed} passed, {failed} failed')
sys.exit(1 if failed else 0)
PY
