#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly (tests/*/bin/Debug/*.Tests.dll) under Mono, with one Xvfb.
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
# One Xvfb for all the GUI tests; it picks a free display itself and says which once it is ready.
# -noreset: without it the server resets when its last client leaves and refuses whoever connects meanwhile.
Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp -noreset 3>"$out/display" >/dev/null 2>&1 & xvfb=$!
trap 'kill $xvfb 2>/dev/null' EXIT
for i in $(seq 100); do [ -s "$out/display" ] && break; sleep 0.1; done
export DISPLAY=":$(cat "$out/display")"
for dll in $dlls; do
  name=$(basename "$dll" .dll)
  (cd "$(dirname "$dll")" && timeout 1200 mono "$runner" "$dll" -noshadow -parallel none -xml "$out/$name.xml") || rc=1
done
passed=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
failed=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$rc" -eq 0 ]
