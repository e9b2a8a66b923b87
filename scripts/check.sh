#!/usr/bin/env bash
# Command (a): installs what is missing, builds everything, runs all tests under Mono and Xvfb,
# and stops what it started. Ends with "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
source scripts/services.sh
trap stop_services EXIT

dotnet build TranscendSQLReport.sln -nologo -v q || exit 1
for t in tests/*/*.vbproj; do dotnet build "$t" -nologo -v q || exit 1; done

XUNIT=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe)
export MONO_REGISTRY_PATH=$(mktemp -d)
passed=0; failed=0
for t in tests/*/*.vbproj; do
  n=$(basename "$t" .vbproj); dll=$(dirname "$t")/bin/Debug/net48/$n.dll
  xml=$(mktemp)
  xvfb-run -a -s "-screen 0 1280x1024x24" mono "$XUNIT" "$dll" -parallel none -noshadow -xml "$xml"
  p=$(grep -o 'passed="[0-9]*"' "$xml" | head -n 1 | tr -dc 0-9); f=$(grep -o 'failed="[0-9]*"' "$xml" | head -n 1 | tr -dc 0-9)
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-1}))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
