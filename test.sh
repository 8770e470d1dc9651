#!/usr/bin/env bash
# Builds everything (library, example, ELU, ShowHelp) and runs all tests; fails when a test fails.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build 001_ZenvatraMatrixLibrary/example/Example.csproj
dotnet test tests/ZenvatraNML.Tests
# The Visual Basic test project builds ELU and ShowHelp; its tests run under Mono, with Xvfb for Windows Forms.
dotnet build tests/VB.Tests/VB.Tests.vbproj
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/VB.Tests/bin/Debug/net48/VB.Tests.dll
