#!/usr/bin/env bash
# Builds everything and runs all the tests under Mono on a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build LorvoBex.slnx -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
xvfb-run -a mono "$runner" tests/*/bin/Debug/net48/LorvoBex.*Tests.dll -parallel none -noshadow
