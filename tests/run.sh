#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly (tests/*/bin/Debug/*.Tests.dll) under Mono and Xvfb.
# Ends with the line "N passed, N failed"; exits non-zero when the build or a test fails.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build FlowCollector.sln -nologo -v:q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
dlls=$(ls "$PWD"/tests/*/bin/Debug/*.Tests.dll 2>/dev/null)
[ -n "$dlls" ] || { echo "0 passed, 0 failed"; exit 1; }
out=$(mktemp -d)
rc=0
for dll in $dlls; do
  name=$(basename "$dll" .dll)
  (cd "$(dirname "$dll")" && timeout 1200 xvfb-run -a mono "$runner" "$dll" -noshadow -parallel none -xml "$out/$name.xml") || rc=1
done
passed=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
failed=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$rc" -eq 0 ]
