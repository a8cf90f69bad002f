#!/bin/bash
# Starts or stops the stand-ins for the servers BradeNor talks to: the FTP servers of AUTODB, FINN
# and ZETT (pyftpdlib), the maker's mail server (python's smtpd DebuggingServer), and StandIns.exe
# (the maker's web site, FINN's statistics and the marketplaces' import side).
# Usage: bash stubs/standins.sh start|stop   (pids in $BRADENOR_RUN/pids, logs in $BRADENOR_RUN/logs)
set -e
cd "$(dirname "${BASH_SOURCE[0]}")/.."
if [ "$1" = start ]; then
    # NuGet would follow the stand-ins' http_proxy, so these are built before env.sh is read.
    for p in StandIns Recorder; do
        [ -f stubs/$p/bin/Debug/net48/$p.exe ] || dotnet build -nologo -v q stubs/$p/$p.vbproj
    done
fi
source stubs/env.sh
mkdir -p "$BRADENOR_RUN/pids" "$BRADENOR_RUN/logs"

run() { # run NAME COMMAND...: in the background, output to logs/NAME.log, pid to pids/NAME
    "${@:2}" >"$BRADENOR_RUN/logs/$1.log" 2>&1 &
    echo $! >"$BRADENOR_RUN/pids/$1"
}

case "$1" in
start)
    for port in 2121 2122 2123 2525 8089; do
        if (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; then
            echo "stand-ins: port $port is taken (stand-ins already running?)" >&2; exit 1
        fi
    done
    for m in AUTODB:2121:adftpuser FINN:2122:finnftpuser ZETT:2123:zettftpuser; do
        IFS=: read -r M PORT USER <<<"$m"
        mkdir -p "$BRADENOR_RUN/ftp/$M/new" "$BRADENOR_RUN/ftp/$M/result" "$BRADENOR_RUN/ftp/$M/done"
        run "ftp$M" /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$PORT" -d "$BRADENOR_RUN/ftp/$M" -w -u "$USER" -P '<FTP_PASSWORD_TEST>'
    done
    run smtp /usr/bin/python3 -u -W ignore -m smtpd -n -c DebuggingServer 127.0.0.1:2525
    run standins mono stubs/StandIns/bin/Debug/net48/StandIns.exe "$BRADENOR_REPO/stubs"
    for port in 2121 2122 2123 2525 8089; do
        for i in $(seq 100); do
            (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break
            [ $i = 100 ] && { echo "stand-ins: port $port does not answer, see $BRADENOR_RUN/logs" >&2; exit 1; }
            sleep 0.2
        done
    done
    echo "stand-ins started"
    ;;
stop)
    for n in standins smtp ftpAUTODB ftpFINN ftpZETT; do
        f="$BRADENOR_RUN/pids/$n"
        [ -f "$f" ] && { kill "$(cat "$f")" 2>/dev/null || true; rm -f "$f"; }
    done
    echo "stand-ins stopped"
    ;;
*)
    echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
