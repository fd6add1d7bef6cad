#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono and Xvfb; prints "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
[ -d stubs/epanet/node_modules ] || (cd stubs/epanet && npm install --no-audit --no-fund >/dev/null) || exit 1
dotnet build sellaTia.sln -nologo -v q -clp:ErrorsOnly || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
passed=0; failed=0; rc=0
for dll in bin/sellaTia.Tests.dll bin/sellaTia.CSharp.Tests.dll; do
  [ -f "$dll" ] || continue
  out=$(xvfb-run -a -s "-screen 0 1600x1000x24" mono "$runner" "$dll" -noshadow -parallel none 2>&1) || rc=1
  echo "$out"
  total=$(echo "$out" | sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' | tail -1)
  [ -n "$total" ] || { rc=1; continue; }
  set -- $total
  passed=$((passed + $1 - $2 - $3)); failed=$((failed + $2 + $3))
done
echo "$passed passed, $failed failed"
[ "$failed" = 0 ] || rc=1
exit $rc
