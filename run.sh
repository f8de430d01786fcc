#!/usr/bin/env bash
# Starts the MapWindow host stand-in with the LorvoBex plug-in; arguments are shapefiles or images to load as layers.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
dotnet build "$here/LorvoBex.slnx" -nologo -v q >/dev/null
MONO_IOMAP=all exec mono "$here/stubs/MapWindow/bin/Debug/net48/MapWindow.exe" "$@"
