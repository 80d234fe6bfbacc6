#!/bin/bash
# Builds everything and runs both test suites (Mono, Xvfb, PostgreSQL: .ci/run installs them)
set -e
cd "$(dirname "$0")"
bash stubs/start-database.sh
for proyecto in 002_TalnoTec/tests 002_TalnoTec/example 001_ShopAislado/tests; do
  dotnet build "$proyecto" -v q -nologo
done
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
timeout 900 xvfb-run -a mono "$runner" 002_TalnoTec/tests/bin/Debug/net48/TalnoTec.Tests.dll \
  001_ShopAislado/tests/bin/Debug/net48/ShopAislado.Tests.exe -noshadow -parallel none
