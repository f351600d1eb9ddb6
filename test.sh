#!/usr/bin/env bash
# Builds every project of Wayfinding.sln, then runs each test project under tests/ with the
# xUnit console runner under Mono. Exits non-zero when the build or any test fails.
set -uo pipefail
cd "$(dirname "$0")"
dotnet build Wayfinding.sln -c Release -nologo -v q || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
export MONO_IOMAP=all
status=0 passed=0 failed=0
for dir in tests/*/; do
  name=$(basename "$dir")
  out=$(mono "$runner" "$dir/bin/Release/net48/$name.dll" -noappdomain 2>&1) || status=1
  echo "$out"
  totals=$(echo "$out" | grep -oE "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" | tail -1)
  [ -n "$totals" ] || { status=1; continue; }
  read -r total errors fails <<<"$(echo "$totals" | grep -oE "[0-9]+" | tr '\n' ' ')"
  passed=$((passed + total - errors - fails)); failed=$((failed + errors + fails))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && exit $status || exit 1
