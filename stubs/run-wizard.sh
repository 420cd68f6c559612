#!/usr/bin/env bash
# Starts the setup wizard here: builds it if needed, starts the stand-ins (standins.sh), runs the
# wizard with mono, passing on this script's arguments (so "continue" reaches modStartup), and ends the
# stand-ins when the wizard exits.
set -e
here=$(cd "$(dirname "$0")" && pwd)
state=${TMPDIR:-/tmp}/setup-standins
dotnet build -nologo -v q "$here/../src" > /dev/null
"$here/standins.sh" start "$state"
trap '"$here/standins.sh" stop "$state"' EXIT
export PATH="$state/bin:$PATH" MONO_IOMAP=all
export NTLM_USER_FILE="$here/ntlm-user.txt" SQLSERVER_STANDIN_INSTANCES="$here/instances.txt"
mono "$here/../src/bin/Debug/net48/SetupAllComponents.exe" "$@"
