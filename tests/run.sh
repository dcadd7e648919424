#!/usr/bin/env bash
# Builds everything and runs the tests under Mono (inside xvfb-run), with a throwaway PostgreSQL.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all B1_PGPORT=${B1_PGPORT:-54329}
dotnet build B1CrystalBox.sln -nologo -v q -clp:ErrorsOnly
if ! pg_isready -q -h 127.0.0.1 -p "$B1_PGPORT"; then
  bash stubs/pg.sh start
  trap 'bash stubs/pg.sh stop' EXIT
fi
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
LANG=fr_FR.UTF-8 xvfb-run -a mono "$RUNNER" tests/bin/Debug/Tests.dll -noshadow -parallel none "$@"
