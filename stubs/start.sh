#!/usr/bin/env bash
# Starts every stand-in that is not already listening, and waits until each answers.
set -e
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$here/data"
start() {  # port, log name, command...
    local port=$1 log=$2; shift 2
    (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && return
    nohup "$@" > "$here/data/$log.log" 2>&1 &
    for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && return; sleep 0.2; done
    echo "stand-in on port $port did not start: see $here/data/$log.log" >&2; return 1
}
start 1433 sqlserver /usr/bin/python3 "$here/sqlserver.py"
start 2121 ftpserver /usr/bin/python3 "$here/ftpserver.py"
start 8080 webservices /usr/bin/python3 "$here/webservices.py"
