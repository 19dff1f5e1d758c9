#!/usr/bin/env bash
# The README's test command: installs what is missing (mono, xvfb), builds, runs the tests under
# Mono and Xvfb and ends with a line "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb >/dev/null || exit 1
fi
dotnet build tests/comsapbietwadWADBackend.Tests.vbproj -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
timeout 1200 xvfb-run -a mono "$runner" tests/bin/Debug/net48/comsapbietwadWADBackend.Tests.dll -noappdomain -parallel none 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' "$log" | tail -n 1)
total=$(sed 's/Total: \([0-9]*\).*/\1/' <<<"$summary"); errors=$(sed 's/.*Errors: \([0-9]*\).*/\1/' <<<"$summary")
failed=$(sed 's/.*Failed: \([0-9]*\)/\1/' <<<"$summary")
[ -n "$summary" ] || { echo "0 passed, 1 failed"; exit 1; }
echo "$((total - failed - errors)) passed, $((failed + errors)) failed"
exit "$rc"
