#!/bin/bash
# Builds the page, starts it with the sample data (start.sh), runs the tests against it, then stops it.
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
trap 'bash "$ROOT/start.sh" stop' EXIT
bash "$ROOT/start.sh"
dotnet test "$ROOT/tests/Tests.vbproj"
