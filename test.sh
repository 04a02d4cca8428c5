#!/usr/bin/env bash
# The tests: installs and starts what they need (setup.sh), builds them with the program, and runs
# them under Mono inside Xvfb. Run it as root.
set -euo pipefail
cd "$(dirname "$0")"
bash setup.sh
dotnet build tests -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/ComplexBOSample.Tests.dll | tee /tmp/complexbo-tests.log
awk -F'[:,] *' '/Total:/ { print "tests: " $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed" }' /tmp/complexbo-tests.log
