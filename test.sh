#!/usr/bin/env bash
# Builds every project and runs all tests under Mono (installs Mono and Xvfb when missing).
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth >/dev/null
fi
dotnet build velrifen.slnx -nologo -v q -clp:ErrorsOnly
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export XDG_DATA_HOME="$(mktemp -d)" MONO_IOMAP=all
status=0
xvfb-run -a mono "$runner" tests/velrifen.Tests/bin/Debug/net48/velrifen.Tests.dll -noshadow | tee /tmp/velrifen-tests.log || status=$?
sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/echo "tests: $((\1-\2-\3-\4)) passed, $((\2+\3)) failed, \4 skipped"/p' /tmp/velrifen-tests.log | bash
exit $status
