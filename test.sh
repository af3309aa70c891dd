#!/usr/bin/env bash
# Builds everything and runs every test under Xvfb (net48 tests run on Mono). The tests reach the
# web services through the stand-in (stubs/StandIn), which stubs/standin.sh starts as their proxy.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Program.slnx
source stubs/standin.sh
xvfb-run -a dotnet test Program.slnx
