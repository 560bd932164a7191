#!/bin/bash
# Builds everything (native stand-ins included) and runs all tests under Mono, in a virtual display
# with a window manager that holds a system tray (the tray program minimises and restores its window).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build QuaroZo.sln
export MONO_IOMAP=all MONO_REGISTRY_PATH="${TMPDIR:-/tmp}/QuaroZoRegistry" PATH="$PWD/stubs/cmd/path:$PATH"
xvfb-run -a sh -c 'fluxbox >/dev/null 2>&1 & dotnet test --no-build QuaroZo.sln'
