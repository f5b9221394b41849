#!/bin/bash
# Starts SendAApp the way it runs on a Windows machine with the NHI EII platform. Build first
# (dotnet build from the repository root); this script runs SendAApp/bin/Debug/net48/SendAApp.exe,
# it does not build it.
# It lays out the working folder with stubs/layout.sh (default run/ at the repository root),
# puts stubs/ on PATH, and runs the program there under Mono. SendAApp connects to a peer on
# TCP 127.0.0.1:11000 as it opens. With no display: xvfb-run -a stubs/start-sendaapp.sh
# Usage: stubs/start-sendaapp.sh [folder]
set -e
stubs=$(dirname "$(readlink -f "$0")")
repo=$(dirname "$stubs")
exe="$repo/SendAApp/bin/Debug/net48/SendAApp.exe"
[ -f "$exe" ] || { echo "$exe is missing: run dotnet build first" >&2; exit 1; }
run=$("$stubs/layout.sh" "${1:-$repo/run}")
export PATH="$stubs:$PATH"
cd "$run"
exec mono "$exe"
