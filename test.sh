#!/usr/bin/env bash
# Builds all three programs, their stand-ins and tests, and runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd tests/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a mono "$runner" Tests.dll -parallel none "$@"
