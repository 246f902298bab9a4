#!/usr/bin/env bash
# Builds every project of QAVS.slnx into out/ and runs all tests under mono, inside Xvfb for the dialog.
set -eu
cd "$(dirname "$0")"
dotnet build QAVS.slnx -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  out/tests/Tests.dll -parallel none -noshadow -xml out/tests/results.xml
