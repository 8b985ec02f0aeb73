#!/bin/bash
# Builds both parts and the stand-ins, then runs all the tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build MSCRM2011.slnx
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mono "$runner" WOClient/tests/bin/Debug/net48/WOClient.Tests.dll
# -noreset: a first X connection closes before the window opens; Xvfb must not reset then.
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" MSCRM2011/tests/bin/Debug/net48/MSCRM2011.Tests.dll
