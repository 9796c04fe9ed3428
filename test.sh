#!/usr/bin/env bash
# Builds, then runs every test assembly with the xunit console runner under mono and Xvfb.
set -uo pipefail
cd "$(dirname "$0")"
./build.sh || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
export MONO_IOMAP=all
# the tests' own temporary folders (missions, B-scans) go into one folder removed after the run
TMPDIR=$(mktemp -d); export TMPDIR
trap 'rm -rf "$TMPDIR"' EXIT
passed=0; failed=0
for t in tests/GPR.Tests/bin/Debug/net48/GPR.Tests.dll tests/GPR.CsTests/bin/Debug/net48/GPR.CsTests.dll; do
  [ -f "$t" ] || continue
  out=$(mktemp)
  xvfb-run -a mono "$runner" "$t" -noshadow -noappdomain -parallel none 2>&1 | tee "$out"
  total=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$out" | tail -1)
  if [ -z "$total" ]; then failed=$((failed + 1)); else
    set -- $total; passed=$((passed + $1 - $2 - $3)); failed=$((failed + $2 + $3)); fi
  rm -f "$out"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
