#!/usr/bin/env bash
# Builds every project, starts the SQL Server stand-in on a fresh data folder, runs all tests
# under Mono (and Xvfb, for the forms), and stops the stand-in again.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build FFDL.sln -nologo -v q

PORT=${SQLSTUB_PORT:-1433}
DATA=$(mktemp -d /tmp/dlm-test-XXXX)
SERVER_PID=""
if [ -f stubs/SqlServer/bin/Debug/SqlServer.exe ]; then
  mono stubs/SqlServer/bin/Debug/SqlServer.exe "$DATA" "$PORT" > "$DATA/server.log" 2>&1 &
  SERVER_PID=$!
  for i in $(seq 1 50); do
    (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && break
    sleep 0.2
  done
fi
stop() { [ -n "$SERVER_PID" ] && kill "$SERVER_PID" 2>/dev/null || true; }
trap stop EXIT

RUNNER=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472)/xunit.console.exe
# A dialog left open would wait for a user: the run is cut off after 40 minutes.
set +e
timeout 2400 xvfb-run -a mono "$RUNNER" tests/bin/Debug/Tests.dll -parallel none | tee "$DATA/tests.log"
rc=${PIPESTATUS[0]}
set -e
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$DATA/tests.log" |
  while read -r total errors failed skipped; do
    echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
  done
exit "$rc"
