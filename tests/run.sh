#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono on a virtual X display.
set -e
cd "$(dirname "$0")/.."
dotnet build Security.sln -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/*/bin/Debug/net48/*.Tests.dll -noshadow
