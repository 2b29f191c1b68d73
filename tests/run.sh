#!/bin/bash
# Builds everything and runs all the tests: FTP server, X display and environment from stubs/env.sh.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
. "$ROOT/stubs/env.sh"
export DOTNET_CLI_UI_LANGUAGE=en
dotnet test "$ROOT/tests" --logger "console;verbosity=normal"
