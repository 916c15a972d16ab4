#!/usr/bin/env bash
# Builds everything and runs all the tests under Mono; ends with "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build CabineTRACKHost.slnx -nologo -v q || exit 1
export MONO_IOMAP=all
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
status=0 passed=0 failed=0
# run DLL [COMMAND...]: runs one test assembly (through COMMAND, if given) and adds up its counts.
run() {
  local results count
  results=$(mktemp)
  "${@:2}" mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" "$1" -noshadow -xml "$results" || status=1
  count=$(grep -o 'passed="[0-9]*"' "$results" | head -1 | tr -dc 0-9); passed=$((passed + ${count:-0}))
  count=$(grep -o 'failed="[0-9]*"' "$results" | head -1 | tr -dc 0-9); failed=$((failed + ${count:-0}))
  rm -f "$results"
}
run tests/CabineTRACKHost.Tests/bin/Debug/net48/CabineTRACKHost.Tests.dll
# The console's tests need X (xvfb-run where no display is set), and a home and temp folder of their
# own for the settings they write and the service lock files they stand in for.
ui=(env HOME="$(mktemp -d)" TMPDIR="$(mktemp -d)")
[ -n "${DISPLAY:-}" ] || ui+=(xvfb-run -a)
run tests/CabineTRACKHostUI.Tests/bin/Debug/net48/CabineTRACKHostUI.Tests.dll "${ui[@]}"
echo "$passed passed, $failed failed"
exit $status
