#!/bin/bash
# Lays out a working folder (default: run/ at the repository root) the way the NHI EII platform
# leaves a Windows machine: its configs under their Windows names (Mono keeps "\" as part of a
# file name), an upload folder, and NHIEIIService started through the sc.exe stand-in, which
# creates the log database. Prints the folder. Usage: stubs/layout.sh [folder]
set -e
stubs=$(dirname "$(readlink -f "$0")")
run=${1:-$stubs/../run}
mkdir -p "$run/upload"
cd "$run"
for f in NHI_Config.XML NHI_AX_Config.XML; do
  [ -f "C:\\NHI\\NHIEII\\NHI_EII\\$f" ] || cp "$stubs/NHI_EII/$f" "C:\\NHI\\NHIEII\\NHI_EII\\$f"
done
export PATH="$stubs:$PATH"
sc.exe query NHIEIIService | grep -q RUNNING || sc.exe start NHIEIIService > /dev/null
pwd
