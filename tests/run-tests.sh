#!/usr/bin/env bash
# Builds everything (the program, its helper library, the stand-ins and the tests) and runs the tests
# under Mono, in Xvfb when there is no display.
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
dotnet build "$root/tests/Meadow2QBO.Tests/Meadow2QBO.Tests.vbproj" -nologo -v quiet
runner="$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)"
export MONO_IOMAP=all
# The tests keep My.Settings and Mono's registry in a home of their own.
export HOME="$(mktemp -d)"
cd "$root/tests/Meadow2QBO.Tests/bin/Debug"
run=(mono "$runner" Meadow2QBO.Tests.dll -parallel none -noshadow "$@")
if [ -z "${DISPLAY:-}" ]; then run=(xvfb-run -a -s "-screen 0 1280x1024x24" "${run[@]}"); fi
"${run[@]}"
