#!/usr/bin/env bash
# Builds the whole project and runs the tests under Mono (with a screen from Xvfb, the pty shim
# for serial ports, and a HOME of its own so no user.config leaks between runs).
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build Suite.slnx -c Release -v q -nologo || exit 1
mkdir -p stubs/serial/bin
gcc -shared -fPIC -o stubs/serial/bin/ptyshim.so stubs/serial/ptyshim.c -ldl || exit 1
# The runner runs from the tests' folder, so the files the programs keep beside their executable
# (help files, ZPRS422.TXT, MR310.INF) are found there.
bin=tests/bin/Release/net48
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.* "$bin"/
home=$(mktemp -d)
out=$(mktemp)
HOME=$home MONO_IOMAP=all LD_PRELOAD=$PWD/stubs/serial/bin/ptyshim.so xvfb-run -a -s "-screen 0 1280x1024x24" \
  timeout 1200 mono --debug "$bin/xunit.console.exe" "$bin/Tests.dll" -noappdomain -parallel none "$@" 2>&1 | tee "$out"
rc=${PIPESTATUS[0]}
line=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" "$out" | tail -1)
if [ -n "$line" ]; then
  read -r n e f s <<<"$(echo "$line" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')"
  echo "Tests: $((n - f - s)) passed, $f failed"
else
  echo "Tests: 0 passed, 1 failed"; rc=1
fi
rm -rf "$home" "$out"
exit $rc
