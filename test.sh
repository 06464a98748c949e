#!/usr/bin/env bash
# Builds the program, its tests and the stand-in SQL Server, then runs every test under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build stubs/SqlServer
dotnet build tests/SICAPMigrador.Tests
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/SICAPMigrador.Tests/bin/Debug/net48/SICAPMigrador.Tests.dll -noshadow
