#!/bin/bash
# Builds everything (native stand-ins included) and runs all tests under Mono, in a virtual display
# with a window manager (the tray program minimises and restores its window); openbox: under fluxbox a window
# restored seconds after it went to the tray was now and then reported minimized again (see README).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build QuaroZo.sln
export MONO_IOMAP=all MONO_REGISTRY_PATH="${TMPDIR:-/tmp}/QuaroZoRegistry" PATH="$PWD/stubs/cmd/path:$PATH"
xvfb-run -a sh -c 'openbox >/dev/null 2>&1 & dotnet test --no-build QuaroZo.sln'
