#!/usr/bin/env bash
# Builds all three programs, their stand-ins and tests, and runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd tests/bin/Debug/net48
status=0
MONO_IOMAP=all xvfb-run -a mono "$runner" Tests.dll -parallel none "$@" | tee xunit.log || status=$?
awk '/Total:/ { gsub(/,/, ""); for (i = 1; i < NF; i++) n[$i] = $(i + 1)
  print "tests: " n["Total:"] - n["Failed:"] - n["Errors:"] - n["Skipped:"] " passed, " n["Failed:"] + n["Errors:"] " failed, " n["Skipped:"] " skipped" }' xunit.log
exit $status
