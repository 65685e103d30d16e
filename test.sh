#!/usr/bin/env bash
# Builds the program and its tests, then runs the tests under Mono on a virtual display, with
# HOME (the program's Personal folder) in a temporary folder.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/aokoneko.Tests -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
out="$(mktemp)"
set +e
HOME="$(mktemp -d)" MONO_IOMAP=all timeout 1800 xvfb-run -a -s "-screen 0 1024x768x24" \
    mono "$runner" tests/aokoneko.Tests/bin/Debug/net48/aokoneko.Tests.dll -noshadow "$@" | tee "$out"
rc=${PIPESTATUS[0]}
set -e
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$out" |
    while read -r total errors failed skipped; do
        echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
    done
exit "$rc"
