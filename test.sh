#!/bin/bash
# Builds both parts and the stand-ins, then runs all the tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build MSCRM2011.slnx
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mono "$runner" WOClient/tests/bin/Debug/net48/WOClient.Tests.dll
MONO_IOMAP=all xvfb-run -a mono "$runner" MSCRM2011/tests/bin/Debug/net48/MSCRM2011.Tests.dll
