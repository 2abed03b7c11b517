#!/usr/bin/env bash
# Starts everything (scripts/start.sh), then runs the tests. The tests empty the database "mrd".
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/start.sh
dotnet test tests/Tests.vbproj
