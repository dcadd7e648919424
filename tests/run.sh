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
RESULTS=tests/bin/Debug/results.xml
rc=0
LANG=fr_FR.UTF-8 xvfb-run -a mono "$RUNNER" tests/bin/Debug/Tests.dll -noshadow -parallel none -xml "$RESULTS" "$@" || rc=$?
python3 -c "import sys,xml.etree.ElementTree as E; a=E.parse(sys.argv[1]).getroot().find('assembly'); print(f\"{int(a.get('passed'))} passed, {int(a.get('failed'))+int(a.get('errors'))} failed, {a.get('skipped')} skipped\")" "$RESULTS" || true
exit $rc
