#!/usr/bin/env bash
# Starts the operator program under Mono: builds it if needed, points the read-only drive
# (DORVONIA_READDRIVE) at the build's drive/ folder and the writable drive (DORVONIA_WRITEDRIVE,
# default ~/.dorvonia) at a folder with the Active and RECIPES directories the program writes to.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
out="$here/src/bin/Debug/net48"
[ -f "$out/DORVONIA.exe" ] || dotnet build "$here/src/DORVONIA.vbproj" >/dev/null
export DORVONIA_READDRIVE="${DORVONIA_READDRIVE:-$out/drive/}"
export DORVONIA_WRITEDRIVE="${DORVONIA_WRITEDRIVE:-$HOME/.dorvonia/}"
mkdir -p "$DORVONIA_WRITEDRIVE/Active" "$DORVONIA_WRITEDRIVE/RECIPES"
export MONO_IOMAP=all
exec mono "$out/DORVONIA.exe" "$@"
