#!/usr/bin/env bash
# The test command (arguments go to the xunit runner, e.g. -class X): prepares the machine (a fresh database), builds, and runs every test with
# Mono under Xvfb; the services stop when it ends.
FRESH_DB=1
source "$(dirname "$0")/setup.sh"

runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e
xvfb-run -a mono "$runner" tests/bin/Release/net48/CentralMatriculas.Tests.dll -parallel none "$@" | tee /tmp/centralmatriculas-tests.log
status=${PIPESTATUS[0]}
set -e
grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' /tmp/centralmatriculas-tests.log |
    awk -F'[:,] *' '{ printf "%d passed, %d failed, %d skipped\n", $2 - $4 - $6 - $8, $4 + $6, $8 }'
exit "$status"
