#!/usr/bin/env bash
# Builds the program and its tests, then runs each test in a process of its own on Mono under
# Xvfb, with a home folder of its own (settings, DYNOTESTS). Ends with 'N passed, N failed'.
set -u
cd "$(dirname "$0")/.."
dotnet build tests/TestComms.Tests.vbproj -nologo -v q || exit 1
exe=src/bin/Debug/net48/TestComms.Tests.exe
passed=0; failed=0
for name in ${1:-$(mono "$exe" --list)}; do
  home=$(mktemp -d)
  if HOME="$home" MONO_IOMAP=all timeout 120 xvfb-run -a -s "-screen 0 1920x1080x24" mono --debug "$exe" "$name" > "$home/out.txt" 2>&1; then
    echo "PASS $name"; passed=$((passed + 1))
  else
    echo "FAIL $name"; grep -v "^  *at " "$home/out.txt" | sed "s/^/    /" | head -40; failed=$((failed + 1))
  fi
  rm -rf "$home"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
