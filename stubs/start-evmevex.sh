#!/bin/bash
# Starts EvmeVex the way it runs on a Windows machine with the NHI EII platform: lays out the
# working folder (stubs/layout.sh; default run/), puts the stand-ins of stubs/ on PATH and runs
# the built EvmeVex.exe there. Build first (README); with no display use: xvfb-run -a <this script>
set -e
stubs=$(dirname "$(readlink -f "$0")")
cd "$("$stubs/layout.sh" "${1:-$stubs/../run}")"
export PATH="$stubs:$PATH"
exec mono "$stubs/../EvmeVex/bin/Debug/net48/EvmeVex.exe"
