#!/usr/bin/env bash
# Starts or stops the stand-ins that the setup wizard needs on this machine (see README.md):
#  - the SQL Server stand-in (SqlServer/) with the instances of instances.txt, keeping what they hold
#    in <state folder>/databases.xml, which a start keeps (delete it to start afresh);
#  - the download server: Python's http.server on 127.0.0.1:8931, serving the installer stand-in
#    (Installer/) under each file name that a Link_* resource of the wizard names;
#  - msiexec.exe, the installer stand-in again, in <state folder>/bin for the PATH.
# Usage: stubs/standins.sh start|stop [state folder]
set -e
here=$(cd "$(dirname "$0")" && pwd)
state=${2:-${TMPDIR:-/tmp}/setup-standins}
case "$1" in
start)
    "$0" stop "$state"
    for project in SqlServer Installer; do dotnet build -nologo -v q "$here/$project" > /dev/null; done
    rm -rf "$state/downloads" "$state/bin"
    mkdir -p "$state/downloads" "$state/bin"
    installer="$here/Installer/bin/Debug/net48/InstallerStandIn.exe"
    install -m 755 "$installer" "$state/bin/msiexec.exe"
    for name in $(grep -oP '<value>http://127\.0\.0\.1:8931/\K[^<]+' "$here/../src/My/Resources/Resources.resx"); do
        cp "$installer" "$state/downloads/$name"
    done
    mono "$here/SqlServer/bin/Debug/net48/SqlServerStandIn.exe" "$here/instances.txt" "$state/databases.xml" > "$state/sqlserver.log" 2>&1 &
    echo $! > "$state/pids"
    python3 -m http.server 8931 --bind 127.0.0.1 --directory "$state/downloads" > "$state/downloads.log" 2>&1 &
    echo $! >> "$state/pids"
    for _ in $(seq 100); do
        grep -q ready "$state/sqlserver.log" && (echo > /dev/tcp/127.0.0.1/8931) 2> /dev/null && exit 0
        sleep 0.2
    done
    echo "The stand-ins did not start; see $state/*.log" >&2
    exit 1
    ;;
stop)
    if [ -f "$state/pids" ]; then kill $(cat "$state/pids") 2> /dev/null || true; rm -f "$state/pids"; fi
    ;;
*)
    echo "Usage: $0 start|stop [state folder]" >&2
    exit 2
    ;;
esac
