#!/usr/bin/env bash
# Builds ERRCheck, lays the stand-ins of stubs/ beside ERRCheck.exe and the sample data files into its
# data folder, serves the update server stand-in on 127.0.0.1:8765 while ERRCheck runs, and starts it.
set -e
cd "$(dirname "$0")"
dotnet build src/ERRCheck.vbproj
dotnet build stubs/StandIn/StandIn.vbproj
out=src/bin/Debug/net48
for name in MainProgram Updater Component ComponentSetup Launcher; do
    cp stubs/StandIn/bin/Debug/net48/StandIn.exe "$out/$name.exe"
done
data="${XDG_CONFIG_HOME:-$HOME/.config}/ERRCheck"
mkdir -p "$data" && cp -n stubs/data/*.txt "$data/"
python3 -m http.server 8765 --bind 127.0.0.1 --directory stubs/server >/dev/null 2>&1 &
trap "kill $!" EXIT
cd "$out"
if [ -n "${DISPLAY:-}" ]; then mono ERRCheck.exe; else xvfb-run -a mono ERRCheck.exe; fi
