#!/usr/bin/env bash
# Runs the example on this machine: starts MariaDB and loads the schema and the sample data,
# builds, then runs ixdeRelExample with the given arguments under xvfb-run (the library calls
# Application.DoEvents).
set -euo pipefail
cd "$(dirname "$0")/.."
bash db/start.sh --sample
dotnet build example/ixdeRelExample.vbproj -v q -nologo >/dev/null
cd example/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a mono ixdeRelExample.exe "$@"
