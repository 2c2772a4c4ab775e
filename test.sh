#!/usr/bin/env bash
# Builds everything and runs the Visual Basic tests under Mono inside Xvfb.
set -eu
cd "$(dirname "$0")"
export PATH="$PWD/stubs/cmd:$PATH"   # cmd.exe stand-in
dotnet build RALVOTIA.slnx -nologo -v q
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472)/xunit.console.exe
xvfb-run -a mono "$runner" tests/RALVOTIA.Tests/bin/Debug/RALVOTIA.Tests.dll -parallel none
