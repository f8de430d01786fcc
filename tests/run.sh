#!/usr/bin/env bash
# Builds everything and runs all the tests under Mono on a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build LorvoBex.slnx -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
results="$(mktemp)"
export MONO_IOMAP=all
status=0
xvfb-run -a mono "$runner" tests/*/bin/Debug/net48/LorvoBex.*Tests.dll -parallel none -noshadow -xml "$results" || status=$?
python3 -c "import sys, xml.etree.ElementTree as E; a = E.parse(sys.argv[1]).getroot().findall('assembly'); print('%d passed, %d failed' % (sum(int(x.get('passed')) for x in a), sum(int(x.get('failed')) + int(x.get('errors', 0)) for x in a)))" "$results"
exit $status
