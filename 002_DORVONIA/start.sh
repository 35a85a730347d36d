#!/usr/bin/env bash
# Starts the operator program under Mono with the B310 module stand-in at the far end of the bus.
# It builds what is missing, starts stubs/B310Modules on B310_BUS (default 127.0.0.1:5310) unless
# B310_BUS is already set, points the read-only drive (DORVONIA_READDRIVE) at the build's drive/
# folder and the writable drive (DORVONIA_WRITEDRIVE, default ~/.dorvonia) at a folder with the
# Active and RECIPES directories the program writes to. The stand-in stops with the program.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
root="$(dirname "$here")"
out="$here/src/bin/Debug/net48"
sim="$root/stubs/B310Modules/bin/Debug/net48/B310Modules.exe"
[ -f "$out/DORVONIA.exe" ] || dotnet build "$here/src/DORVONIA.vbproj" >/dev/null
export MONO_IOMAP=all
if [ -z "${B310_BUS:-}" ]; then
    [ -f "$sim" ] || dotnet build "$root/stubs/B310Modules/B310Modules.vbproj" >/dev/null
    export B310_BUS=127.0.0.1:5310
    mono "$sim" "$B310_BUS" "$root/stubs/B310Modules/inputs.txt" >/dev/null 2>&1 &
    simpid=$!
    trap 'kill $simpid 2>/dev/null' EXIT
    sleep 2
fi
export DORVONIA_READDRIVE="${DORVONIA_READDRIVE:-$out/drive/}"
export DORVONIA_WRITEDRIVE="${DORVONIA_WRITEDRIVE:-$HOME/.dorvonia/}"
mkdir -p "$DORVONIA_WRITEDRIVE/Active" "$DORVONIA_WRITEDRIVE/RECIPES"
mono "$out/DORVONIA.exe" "$@"
