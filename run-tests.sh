#!/bin/bash
# Builds everything and runs both test suites (Mono, Xvfb, PostgreSQL: .ci/run installs them)
set -e
cd "$(dirname "$0")"
bash stubs/start-database.sh
for proyecto in TalnoTec/tests TalnoTec/example ShopAislado/tests; do
  dotnet build "$proyecto" -v q -nologo
done
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
timeout 900 xvfb-run -a mono "$runner" TalnoTec/tests/bin/Debug/net48/TalnoTec.Tests.dll \
  ShopAislado/tests/bin/Debug/net48/ShopAislado.Tests.exe -noshadow -parallel none
