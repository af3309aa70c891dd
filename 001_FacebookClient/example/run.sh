#!/usr/bin/env bash
# Runs the example against the stand-in for Facebook's REST server (stubs/StandIn), with the
# application key and secret of its graph, stubs/facebook-graph.json.
set -euo pipefail
cd "$(dirname "$0")/../.."
for project in 001_FacebookClient/example/Example.vbproj stubs/StandIn/StandIn.csproj; do
    dotnet build -v q -nologo "$project"
done
source stubs/standin.sh
mono 001_FacebookClient/example/bin/Debug/net48/Example.exe $(python3 -c 'import json
app = json.load(open("stubs/facebook-graph.json"))["app"]
print(app["api_key"], app["secret"])')
