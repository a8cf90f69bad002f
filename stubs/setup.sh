#!/bin/bash
# Usage: bash stubs/setup.sh DATA_DIR PROGRAM_DIR
# Builds the stand-in for the Microsoft Access ODBC driver into $BRADENOR_RUN/odbc (with its
# odbcinst.ini and an empty odbc.ini, found through ODBCSYSINI) and makes DATA_DIR fresh: the sample
# Belvevo.mdb from stubs/db/belvevo.sql plus a pristine copy Belvevo.mdb.sample, placeholder pictures
# in Bilder/Bruktbil, WEBIntegrasjon; and config.xml two folders above PROGRAM_DIR pointing at DATA_DIR.
set -e
STUBS="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
RUN="${BRADENOR_RUN:-$(dirname "$STUBS")/run}"
DATA="$1"
PROG="$2"
[ -n "$DATA" ] && [ -n "$PROG" ] || { echo "usage: $0 DATA_DIR PROGRAM_DIR" >&2; exit 1; }

ODBC="$RUN/odbc"
LIBDIR="/usr/lib/$(gcc -print-multiarch)/odbc"
mkdir -p "$ODBC"
gcc -shared -fPIC -O2 -o "$ODBC/accessodbc.so" "$STUBS/odbc/accessodbc.c" \
    -L"$LIBDIR" -Wl,--no-as-needed -l:libsqlite3odbc.so -Wl,-rpath,"$LIBDIR" -ldl
printf '[Microsoft Access Driver (*.mdb)]\nDriver=%s\n' "$ODBC/accessodbc.so" > "$ODBC/odbcinst.ini"
: > "$ODBC/odbc.ini"

mkdir -p "$DATA"
DATA="$(cd "$DATA" && pwd)"
rm -rf "$DATA/Belvevo.mdb" "$DATA/Belvevo.mdb.sample" "$DATA/Bilder" "$DATA/WEBIntegrasjon"
sqlite3 "$DATA/Belvevo.mdb" < "$STUBS/db/belvevo.sql"
cp "$DATA/Belvevo.mdb" "$DATA/Belvevo.mdb.sample"
mkdir -p "$DATA/Bilder/Bruktbil" "$DATA/WEBIntegrasjon"

# Each picture a 1024x768 PNG of one colour (System.Drawing reads it whatever the name says).
sqlite3 "$DATA/Belvevo.mdb" "SELECT Filnavn FROM Bilder" | /usr/bin/python3 -c '
import sys, zlib, struct
def chunk(t, d): return struct.pack(">I", len(d)) + t + d + struct.pack(">I", zlib.crc32(t + d))
for i, name in enumerate(sys.stdin.read().split()):
    row = b"\0" + bytes([40 * i % 256, 90, 200 - 15 * i % 200]) * 1024
    with open(sys.argv[1] + "/" + name, "wb") as f:
        f.write(b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", 1024, 768, 8, 2, 0, 0, 0))
                + chunk(b"IDAT", zlib.compress(row * 768)) + chunk(b"IEND", b""))
' "$DATA/Bilder/Bruktbil"

CONF="$(dirname "$(dirname "$PROG")")"
mkdir -p "$CONF"
echo "<config><unc><navn>Belvevo</navn><path>$DATA</path></unc></config>" > "$CONF/config.xml"
