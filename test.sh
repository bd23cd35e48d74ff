#!/usr/bin/env bash
# Builds both plug-ins, the stand-ins and the tests, then runs the tests under Mono, on a
# virtual display where none is set.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all TEMP="${TEMP:-/tmp}"
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1280x1024x24" "$0" "$@"; fi
dotnet build Plugins.slnx -v q -nologo -clp:ErrorsOnly
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
for tests in 001_Earthwork/tests/bin/Debug/net48/Earthwork.Tests.dll 002_Xsect2Surf/tests/bin/Debug/net48/Xsect2Surf.Tests.dll; do
    mono "$runner" "$tests"
done
