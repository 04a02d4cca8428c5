#!/usr/bin/env bash
# Starts the program: installs what it needs (setup.sh), builds it and runs it under Mono, inside
# Xvfb where there is no display. Run it as root.
set -euo pipefail
cd "$(dirname "$0")"
bash setup.sh
dotnet build src -nologo -v q
if [ -n "${DISPLAY:-}" ]; then exec mono src/bin/Debug/net48/ComplexBOSample.exe; fi
exec xvfb-run -a mono src/bin/Debug/net48/ComplexBOSample.exe
