#!/usr/bin/env bash
# Builds the stand-ins, the program and the tests, starts the database services, runs the tests under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/Prinerex.Tests/Prinerex.Tests.vbproj -nologo -v q -clp:ErrorsOnly
source scripts/services.sh
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd tests/Prinerex.Tests/bin/Debug/net48
export LANG=es_ES.UTF-8 MONO_IOMAP=all
xvfb-run -a mono "$runner" Prinerex.Tests.dll -parallel none
