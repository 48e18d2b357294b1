#!/usr/bin/env bash
# Builds the whole suite and runs every test suite: the .NET one with dotnet test,
# the net48 ones (001 in VB, 009 in C#) under Mono with xunit.runner.console.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Welvidex.sln -nologo -v q
dotnet test tests/Welvidex.Tests --no-build -nologo
XDG_DATA_HOME="$(mktemp -d)" mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/RallaFen.Tests/bin/Debug/net48/RallaFen.Tests.dll
# 001 ControlActivation: the licensing-engine stand-in (stubs/filechck, C) built next to the exe and next to its
# VB tests, then the VB suite under Mono + Xvfb.
for dir in 001_ControlActivation/src/bin/Debug/net48 tests/ControlActivation.Tests/bin/Debug/net48; do
  gcc -shared -fPIC -O2 -o "$dir/filechck64.dll" stubs/filechck/filechck.c
done
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/ControlActivation.Tests/bin/Debug/net48/ControlActivation.Tests.dll -noshadow
