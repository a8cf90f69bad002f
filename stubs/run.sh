#!/bin/bash
# The README's start command: builds BradeNor, copies it to the program folder $BRADENOR_RUN/program/bin
# (config.xml then lies in $BRADENOR_RUN), makes the sample dealer in $BRADENOR_RUN/data, starts the
# stand-ins and runs the service under mono-service in the foreground. Ctrl-C (or TERM) stops the
# service and the stand-ins.
set -e
cd "$(dirname "${BASH_SOURCE[0]}")/.."
# NuGet would follow the stand-ins' http_proxy, so everything is built before env.sh is read.
dotnet build -nologo -v q src/BradeNor.vbproj
for p in StandIns Recorder; do dotnet build -nologo -v q stubs/$p/$p.vbproj; done
source stubs/env.sh
PROG="$BRADENOR_RUN/program/bin"
mkdir -p "$PROG"
cp -r src/bin/Debug/net48/. "$PROG/"
bash stubs/setup.sh "$BRADENOR_RUN/data" "$PROG"
bash stubs/standins.sh start

stop() {
    trap - EXIT INT TERM
    if [ -n "$PID" ] && kill -0 "$PID" 2>/dev/null; then
        kill -TERM "$PID"    # mono-service runs OnStop
        for i in $(seq 30); do kill -0 "$PID" 2>/dev/null || break; sleep 1; done
        kill -KILL "$PID" 2>/dev/null || true
    fi
    bash stubs/standins.sh stop
}
trap stop EXIT
trap 'exit 130' INT TERM
# In the background and waited for, so that Ctrl-C reaches the trap at once.
mono-service --no-daemon -l:"$BRADENOR_RUN/bradenor.lock" -d:"$PROG" "$PROG/BradeNor.exe" &
PID=$!
wait "$PID"
