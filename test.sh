#!/usr/bin/env bash
# Builds every part (Skate.sln) and runs every test assembly under Mono, with an X display for the forms.
# Ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Skate.sln -nologo -v:q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :97 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  xvfb=$!
  export DISPLAY=:97
  sleep 1
fi
# a CUPS printer queue for the TIFF printing test (System.Drawing printing under Mono needs one)
sh tests/LandaRenImaging.Tests/start-test-printer.sh >/dev/null 2>&1
passed=0; failed=0
for proj in $(dotnet sln Skate.sln list | grep -E '^tests/' | tr '\\' '/'); do
  name=$(basename "$proj"); dll="$(dirname "$proj")/bin/Debug/${name%.*}.dll"
  out=$(timeout 900 mono "$runner" "$dll" -noshadow -parallel none 2>&1)
  rc=$?
  echo "$out" | grep -vE '^\s*$' | tail -n 40
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -n 1)
  if [ -n "$line" ]; then
    t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
    e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
    f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
    s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
    passed=$((passed + t - f - s)); failed=$((failed + f + e))
  else
    echo "no result from $dll (exit $rc)"; failed=$((failed + 1))
  fi
done
[ -n "${xvfb:-}" ] && kill "$xvfb" 2>/dev/null
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
