# Environment for the program, the tests and the stand-ins (source it): paths written with "\",
# the ODBC driver stand-in, and the code's fixed http addresses sent to the local HTTP stand-in.
export BRADENOR_REPO="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
export BRADENOR_RUN="${BRADENOR_RUN:-$BRADENOR_REPO/run}"
export MONO_IOMAP=all
export ODBCSYSINI="$BRADENOR_RUN/odbc"
export http_proxy=http://127.0.0.1:8089
export no_proxy=127.0.0.1,localhost
