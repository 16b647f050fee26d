#!/usr/bin/env bash
# Builds every part and runs the tests (xunit under Mono and Xvfb) against the local services.
# Usage: scripts/test.sh [extra xunit.console arguments, e.g. -class Tests.IniTests]
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
"$top/scripts/services.sh"
dotnet build "$top/RenbeRel.sln" -nologo -v q -clp:ErrorsOnly
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd "$top/tests/bin/Debug/net48"
set +e
MONO_IOMAP=all LANG=pt_BR.UTF-8 timeout 1800 xvfb-run -a -s "-screen 0 1280x800x24" \
  mono --debug "$runner" Tests.dll -noshadow "$@" 2>&1 | tee /tmp/renberel-tests.log
rc=${PIPESTATUS[0]}
set -e
summary=$(grep -a "Tests  Total:" /tmp/renberel-tests.log | tail -1)
failed=$(( $(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary") + $(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary") ))
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
echo "$((total - failed)) passed, $failed failed"
exit "$rc"
