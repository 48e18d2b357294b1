#!/usr/bin/env bash
# Builds the whole suite and runs every test suite: the .NET one with dotnet test,
# the net48 ones (001 in VB, 009 in C#) under Mono with xunit.runner.console.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Welvidex.sln -nologo -v q
dotnet test tests/Welvidex.Tests --no-build -nologo
XDG_DATA_HOME="$(mktemp -d)" mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/RallaFen.Tests/bin/Debug/net48/RallaFen.Tests.dll
