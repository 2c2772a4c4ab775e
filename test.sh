#!/usr/bin/env bash
# Builds everything, starts the SQL Server replacement (stubs/sqlserver) and runs the Visual Basic
# tests under Mono inside Xvfb.
set -eu
cd "$(dirname "$0")"
export PATH="$PWD/stubs/cmd:$PATH"   # cmd.exe stand-in
dotnet build RALVOTIA.slnx -nologo -v q
stubs/sqlserver/start.sh
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472)
# The runner runs beside RALVOTIA.exe, so Application.StartupPath is the program's folder.
cp -n "$runner"/* tests/RALVOTIA.Tests/bin/Debug/
xvfb-run -a mono tests/RALVOTIA.Tests/bin/Debug/xunit.console.exe tests/RALVOTIA.Tests/bin/Debug/RALVOTIA.Tests.dll -parallel none -noshadow
