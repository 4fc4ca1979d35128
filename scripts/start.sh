#!/bin/bash
# Starts one DrataNor window: scripts/start.sh NAME [ARGS...]; no NAME lists the windows.
set -e
root="$(cd "$(dirname "$0")/.." && pwd)"
exe="$root/src/bin/Debug/net48/DrataNor.exe"
[ -f "$exe" ] || dotnet build "$root/src/DrataNor.vbproj" >/dev/null
export DISPLAY="${DISPLAY:-:99}" MONO_IOMAP=all
exec mono "$exe" "$@"
