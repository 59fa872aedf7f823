#!/usr/bin/env bash
# Starts the sites (./run.sh start), runs the tests in tests/ against them, and stops them.
set -eu
cd "$(dirname "$0")"
./run.sh start
trap './run.sh stop' EXIT
dotnet test tests/Tests.vbproj -nologo
