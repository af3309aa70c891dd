#!/usr/bin/env bash
# Starts the image editor on Mono with the stand-in for its vendor's hosts (stubs/StandIn) as its
# proxy and the stand-in opener (stubs/opener) first on PATH. Needs a desktop (DISPLAY set).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build -v q -nologo Program.slnx
source stubs/standin.sh
mono 002_paintWindow/src/bin/Debug/net48/paintWindow.exe
