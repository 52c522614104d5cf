#!/usr/bin/env bash
# The test command: builds everything, starts the example with its database side, runs the tests
# and stops what it started.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build -nologo -v q || exit 1
trap 'bash example/stop.sh' EXIT
bash example/start.sh || { tail -n 40 .run/*.log; exit 1; }
dotnet test tests --no-build -nologo
