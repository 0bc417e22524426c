#!/usr/bin/env bash
# Builds everything and runs all tests (xunit under mono, windows under Xvfb).
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24" "$0" "$@"
fi
dotnet build Loader.sln -nologo -v q
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
passed=0; failed=0; rc=0
for dll in tests/*/bin/Debug/net48/*Tests.dll; do
  mono "$runner" "$dll" -parallel none -noshadow -xml "$dll.xml" || rc=1
  p=$(grep -o 'passed="[0-9]*"' "$dll.xml" | head -1 | tr -dc 0-9); f=$(grep -o 'failed="[0-9]*"' "$dll.xml" | head -1 | tr -dc 0-9)
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
exit $rc
