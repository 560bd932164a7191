#!/bin/bash
# Starts the QuaroZo Download Manager (001_GarnoLin) under Mono as its users would.
#   ./run.sh [--server] [--sample] [program arguments]
# The Windows folders the program reads (PUBLIC, APPDATA, TEMP, windir) and Mono's registry live in
# $GARNOLIN_HOME (default ~/.garnolin); --sample lays the sample practice (001_GarnoLin/sample) there.
# --server first starts the update server stand-in (stubs/UpdateServer, after its setup.sh), stopped when
# the program ends; its report log is $GARNOLIN_HOME/updateserver.log.
set -euo pipefail
cd "$(dirname "$0")"
home="${GARNOLIN_HOME:-$HOME/.garnolin}"
[ -f 001_GarnoLin/src/bin/Debug/net48/GarnoLin.exe ] || dotnet build QuaroZo.sln
mkdir -p "$home"/{public,appdata,temp,windir/system32}
export PUBLIC="$home/public" APPDATA="$home/appdata" TEMP="$home/temp" Temp="$home/temp" windir="$home/windir" \
       ComSpec=cmd.exe COMPUTERNAME="$(hostname)" MONO_IOMAP=all MONO_REGISTRY_PATH="$home/registry" \
       TASKSCHEDULER_FILE="$home/tasks.txt" PATH="$PWD/stubs/cmd/path:$PATH"
if [ "${1:-}" = "--server" ]; then
  shift; bash stubs/UpdateServer/setup.sh
  mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$PWD/stubs/UpdateServer/data" "$home/updateserver.log" &
  trap "kill $!" EXIT
fi
if [ "${1:-}" = "--sample" ]; then shift; bash 001_GarnoLin/sample/install.sh "$home"; fi
# The program folder: the program removes libraries from it at start and loads them from itself.
rm -rf "$home/app" && cp -r 001_GarnoLin/src/bin/Debug/net48 "$home/app" && cd "$home/app"
if [ -n "${DISPLAY:-}" ]; then mono GarnoLin.exe "$@"; exit; fi
xvfb-run -a -s "-screen 0 1280x1024x24" sh -c 'fluxbox >/dev/null 2>&1 & exec mono GarnoLin.exe "$@"' sh "$@"
