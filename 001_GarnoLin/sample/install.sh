#!/bin/bash
# Lays the sample practice into DEST: DEST/public (for %PUBLIC%) and DEST/forum (the server root),
# and sets HKLM\Software\QuaroZo\SharedVar CFServerRoot = DEST/forum in Mono's registry, which
# keeps HKLM in $MONO_REGISTRY_PATH (default /etc/mono/registry) as one values.xml per key.
set -euo pipefail
[ $# -eq 1 ] || { echo "usage: $0 DEST" >&2; exit 2; }
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$1"
dest=$(cd "$1" && pwd)
rm -rf "$dest/public" "$dest/forum"
cp -r "$here/public" "$here/forum" "$dest/"

key="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/quarozo/sharedvar"
v="$dest/forum"
v=${v//&/&amp;}; v=${v//</&lt;}; v=${v//>/&gt;}
mkdir -p "$key"
printf '<values>\n<value name="CFServerRoot"\ntype="string">%s</value>\n</values>\n' "$v" > "$key/values.xml"
