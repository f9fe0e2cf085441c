#!/usr/bin/env bash
# Builds both programs, the stand-ins in stubs/ and the tests, then runs every test under Mono
# (on a virtual X display when none is set). Its last line is "N passed, N failed".
set -u
cd "$(dirname "$0")"
for project in 001_MyriadNewsPostAudioBoom/tests/MyriadNewsPostAudioBoom.Tests.vbproj 002_MyriadNewsPostTweet/tests/MyriadNewsPostTweet.Tests.vbproj; do
  dotnet build "$project" -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
done
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :98 -screen 0 1024x768x24 >/dev/null 2>&1 &
  trap "kill $!" EXIT
  export DISPLAY=:98
  sleep 2
fi
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0 failed=0
for dll in 001_MyriadNewsPostAudioBoom/tests/bin/Debug/net48/MyriadNewsPostAudioBoom.Tests.dll 002_MyriadNewsPostTweet/tests/bin/Debug/net48/MyriadNewsPostTweet.Tests.dll; do
  results=$(mktemp)
  (cd "$(dirname "$dll")" && MONO_IOMAP=all timeout 900 mono "$runner" "$(basename "$dll")" -parallel none -noshadow -xml "$results")
  counts=$(grep -o '<assembly [^>]*>' "$results" 2>/dev/null)
  if [ -z "$counts" ]; then
    failed=$((failed + 1))
  else
    passed=$((passed + $(printf '%s' "$counts" | sed 's/.* passed="\([0-9]*\)".*/\1/')))
    failed=$((failed + $(printf '%s' "$counts" | sed 's/.* failed="\([0-9]*\)".*/\1/') + $(printf '%s' "$counts" | sed 's/.* errors="\([0-9]*\)".*/\1/')))
  fi
  rm -f "$results"
done
echo "$passed passed, $failed failed"
[ "$failed" = 0 ]
