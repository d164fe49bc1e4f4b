#!/usr/bin/env bash
# Builds everything and runs every test assembly under Mono; ends with "P passed, F failed".
set -u
cd "$(dirname "$0")/.."
# The server manager's tests open windows: without a display they run under Xvfb.
if [ -z "${DISPLAY:-}" ] && command -v xvfb-run >/dev/null; then exec xvfb-run -a bash "$0" "$@"; fi
# The forms ask for Tahoma: fonts.conf lets fontconfig find the one of fonts-wine.
export MONO_IOMAP=all FONTCONFIG_FILE="$PWD/002_SSWIServerManager/fonts.conf"
dotnet build SSWI.slnx -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
passed=0 failed=0 status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  # A test project that carries its own copy of the runner runs from it (its folder is the install folder).
  run="$runner"; [ -f "$(dirname "$dll")/xunit.console.exe" ] && run="$(dirname "$dll")/xunit.console.exe"
  out=$(timeout 900 mono --debug "$run" "$dll" -noappdomain 2>&1) || status=1
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -n 1)
  [ -n "$line" ] || { failed=$((failed + 1)); status=1; continue; }
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  bad=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1 \2/' | awk '{print $1 + $2}')
  passed=$((passed + total - bad)) failed=$((failed + bad))
done
echo "$passed passed, $failed failed"
exit $status
