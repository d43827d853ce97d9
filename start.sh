#!/usr/bin/env bash
# Builds, lays out the data folder daten/ from the shipped SQL and the start's own rows, and starts
# the host stand-in with the plug-in, reading the host's commands from the terminal.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build -v q -nologo MPSconi.sln | tail -n 3
rm -rf daten && mkdir daten
sqlite3 daten/SconiPlugin.mdb < src/SconiPlugin.sql
sqlite3 daten/SconiPlugin_local.mdb < src/SconiPlugin_local.sql
sqlite3 daten/SconiPlugin.mdb < stubs/Startdaten/Startdaten.sql
# "./start.sh client": this machine is a client and sends through the server (local setting 1).
if [ "${1:-}" = client ]; then sqlite3 daten/SconiPlugin_local.mdb "UPDATE tbl_Einstellungen SET Wert = 'False' WHERE ID = 1"; fi
export SCONI_SENDLOG="$PWD/daten/gesendet.log" PATH="$PWD/stubs/Programme:$PATH"
exec mono stubs/MediaPortalHost/bin/Debug/net48/MediaPortalHost.exe src/bin/Debug/net48/MPSconi.dll daten
