#!/usr/bin/env bash
# Builds the program, its tests and the SQL Server stand-in, starts the stand-in, then
#   ./run.sh        starts the program
#   ./run.sh test   runs all the tests
# under Xvfb where there is no display (-noreset: a server that resets when its last client
# leaves refuses now and then the next one). The stand-in's registry, sign-in file and databases
# live in .stubs/ (STUB_HOME to move them).
set -euo pipefail
cd "$(dirname "$0")"
export STUB_HOME="${STUB_HOME:-$PWD/.stubs}"
export MONO_REGISTRY_PATH="$STUB_HOME/registry" NTLM_USER_FILE="$STUB_HOME/ntlm_user" SQLSTUB_DATA="$STUB_HOME/sql"
mkdir -p "$MONO_REGISTRY_PATH"
dotnet build tests/Tests.vbproj -nologo -v q

listening() { (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; }
if ! listening; then
    mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe src/EACS_73.sql > "$STUB_HOME/sqlserver.log" 2>&1 &
    trap "kill $! 2>/dev/null" EXIT
    for _ in $(seq 100); do listening && break; sleep 0.1; done
fi

display() { if [ -n "${DISPLAY:-}" ]; then "$@"; else xvfb-run -a -s "-screen 0 1024x768x24 -noreset" "$@"; fi; }
if [ "${1:-}" = test ]; then
    runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.15.2/tools/nunit3-console.exe"
    status=0
    display mono "$runner" tests/bin/Debug/net48/Tests.exe --inprocess --result="$STUB_HOME/TestResult.xml" || status=$?
    sed -n 's/.*<test-run [^>]* passed="\([0-9]*\)" failed="\([0-9]*\)".*/\1 passed, \2 failed/p' "$STUB_HOME/TestResult.xml"
    exit $status
else
    display mono src/bin/Debug/net48/AC072AC073VERSIYONCHANGE.exe
fi
