#!/usr/bin/env bash
# Builds the whole suite and runs all the tests: xunit.console under mono inside xvfb-run.
set -u
cd "$(dirname "$0")/.."
dotnet build Forum32.slnx -nologo -v q || exit 1
cd tests/bin/Debug/net48 || exit 1
export MONO_IOMAP=all HOME="$(mktemp -d)" PATH="$PWD/../../../../stubs/shell:$PATH"
xvfb-run -a mono xunit.console.exe Tests.dll -parallel none "$@" 2>&1 | tee "$HOME/xunit.out"
rc=${PIPESTATUS[0]}
awk -F'[:,] *' '/Tests  Total:/ { print $2-$4-$6-$8 " passed, " $4+$6 " failed, " $8 " skipped" }' "$HOME/xunit.out"
exit "$rc"
