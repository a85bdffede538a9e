#!/bin/bash
# Starts BeldaVia here with its stand-ins: builds the program and the SQL Server stand-in, makes
# the destination database DATABASE (default Recording) from src/Database/Destination.sql when it
# does not exist yet, starts the stand-in on 127.0.0.1:1433 and opens the main window on $DISPLAY,
# or under Xvfb when there is no display. Type 127.0.0.1 as the destination server.
set -eu
cd "$(dirname "$0")/.."
DATABASE=${1:-Recording}
STANDIN=stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe
export NTLM_USER_FILE=$PWD/stubs/SqlServer/ntlm-user MONO_IOMAP=all
dotnet build -v q src/BeldaVia.vbproj
dotnet build -v q stubs/SqlServer/SqlServerStandIn.vbproj
DATA=${SQLSERVER_STANDIN_DATA:-/tmp/sqlserver-standin}
[ -f "$DATA/${DATABASE,,}.db" ] || mono "$STANDIN" --create "$DATABASE" --script src/Database/Destination.sql
mono "$STANDIN" & STANDIN_PID=$!
trap 'kill $STANDIN_PID 2>/dev/null || true' EXIT
if [ -n "${DISPLAY:-}" ]; then mono src/bin/Debug/net48/BeldaVia.exe
else xvfb-run -a -s "-screen 0 1024x768x24" mono src/bin/Debug/net48/BeldaVia.exe; fi
