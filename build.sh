#!/usr/bin/env bash
# Builds every project of the solution, then runs every test assembly under Mono.
# Tests that make windows need a display: run it as `xvfb-run -a ./build.sh`.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build All.sln -nologo -v q
export MONO_IOMAP=all
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
passed=0 failed=0 rc=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  out=$(mono "$runner" "$dll" -noshadow 2>&1) || rc=1
  echo "$out"
  line=$(echo "$out" | grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' | tail -1)
  total=$(echo "$line" | sed 's/Total: \([0-9]*\).*/\1/'); errs=$(echo "$line" | sed 's/.*Errors: \([0-9]*\).*/\1/'); fails=$(echo "$line" | sed 's/.*Failed: \([0-9]*\)/\1/')
  [ -n "$line" ] || { rc=1; continue; }
  passed=$((passed + total - fails - errs)); failed=$((failed + fails + errs))
done
echo "$passed passed, $failed failed"
exit $rc
