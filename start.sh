#!/bin/bash
# Builds SynchroClient and starts it under Mono with the stand-ins of stubs/ (see README.md): the
# stand-in MDB and voting-system config in run/, and what stubs/env.sh starts and sets.
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
. "$ROOT/stubs/env.sh"
dotnet build "$ROOT/src" -c Release -o "$RUN/build" -nologo -v q
mkdir -p "$RUN/app"
# the program's own settings (SynchroClient.exe.config) are kept across builds; -u: a running SynchroClient is not overwritten
find "$RUN/build" -maxdepth 1 -type f ! -name SynchroClient.exe.config -exec cp -u {} "$RUN/app/" \;
[ -f "$RUN/app/SynchroClient.exe.config" ] || cp "$RUN/build/SynchroClient.exe.config" "$RUN/app/"
[ -f "$RUN/voting.mdb" ] || sqlite3 "$RUN/voting.mdb" < "$ROOT/stubs/mdb.sql"
sed "s|MDB_PATH|$RUN/voting.mdb|" "$ROOT/stubs/voting-system.config" > "$RUN/voting-system.config"
sed -i "s|key=\"SolrorenConfig\" value=\"\"|key=\"SolrorenConfig\" value=\"$RUN/voting-system.config\"|" "$RUN/app/SynchroClient.exe.config"
export NETSH_LOG=${NETSH_LOG:-$RUN/netsh.log}
cd "$RUN/app"
exec ./SynchroClient SynchroClient.exe
