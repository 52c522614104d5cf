#!/usr/bin/env bash
# The test command: starts the example with its database side (which builds the controls, the
# stand-ins and the page), builds and runs the tests, and stops what it started.
set -uo pipefail
cd "$(dirname "$0")/.."
trap 'bash example/stop.sh' EXIT
bash example/start.sh || { tail -n 40 .run/*.log; exit 1; }
dotnet test tests -nologo
