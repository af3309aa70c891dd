#!/usr/bin/env bash
# Builds everything and runs every test under Xvfb (net48 tests run on Mono).
set -euo pipefail
cd "$(dirname "$0")"
xvfb-run -a dotnet test Program.slnx
