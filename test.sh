#!/usr/bin/env bash
# Builds everything and runs all the tests under Mono; ends with "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build CabineTRACKHost.slnx -nologo -v q || exit 1
export MONO_IOMAP=all
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
results=$(mktemp)
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/CabineTRACKHost.Tests/bin/Debug/net48/CabineTRACKHost.Tests.dll -noshadow -xml "$results"
status=$?
passed=$(grep -o 'passed="[0-9]*"' "$results" | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$results" | head -1 | tr -dc 0-9)
echo "${passed:-0} passed, ${failed:-0} failed"
rm -f "$results"
exit $status
