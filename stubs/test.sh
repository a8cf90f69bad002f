#!/usr/bin/env bash
# The README's test command: builds BradeNor and its tests, makes the tests' sample dealer,
# starts the stand-ins, runs the tests and stops the stand-ins again.
set -eu
cd "$(dirname "$0")/.."
# NuGet would follow the stand-ins' http_proxy, so everything is built before env.sh is read.
dotnet build tests/BradeNor.Tests -nologo -v q
source stubs/env.sh
bash stubs/setup.sh "$BRADENOR_RUN/testdata" tests/BradeNor.Tests/bin/Debug/net48
bash stubs/standins.sh start
trap 'bash stubs/standins.sh stop' EXIT
dotnet test --no-build tests/BradeNor.Tests
