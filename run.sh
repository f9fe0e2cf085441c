#!/usr/bin/env bash
# Starts one of the two programs with what it needs from stubs/:
#   bash run.sh audioboom /PROFILE=Demo /DATABASE=News /STORYID=1001 /AUDIO=stubs/data/clip.wav
#   bash run.sh tweet /HEAD=News: /TWEET=text /TAIL=#tag
# The stand-ins (HostStubs.exe) start in the background unless they already run; either way they
# write the registry settings first. Their console, with each sign-in PIN, goes to
# ${TMPDIR:-/tmp}/HostStubs.log.
set -u
cd "$(dirname "$0")"
case "${1:-}" in
  audioboom) project=001_MyriadNewsPostAudioBoom/src/MyriadNewsPostAudioBoom ;;
  tweet) project=002_MyriadNewsPostTweet/src/MyriadNewsPostTweet ;;
  *) echo "usage: bash run.sh audioboom|tweet [switches...]"; exit 2 ;;
esac
shift
for build in stubs/HostStubs/HostStubs "$project"; do
  dotnet build "$build.vbproj" -nologo -v q >/dev/null || { echo "build of $build failed"; exit 1; }
done
log="${TMPDIR:-/tmp}/HostStubs.log"
mono stubs/HostStubs/bin/Debug/net48/HostStubs.exe >>"$log" 2>&1 &
sleep 3
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &
  export DISPLAY=:99
  sleep 2
fi
MONO_IOMAP=all exec mono "$(dirname "$project")/bin/Debug/net48/$(basename "$project").exe" "$@"
