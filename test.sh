#!/usr/bin/env bash
# Starts the sites (./run.sh start), runs the tests in tests/ against them, and stops them.
set -eu
cd "$(dirname "$0")"
# The design-time example's editors need an X display (xvfb-run).
if ! dpkg -s xvfb >/dev/null 2>&1; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq xvfb >/dev/null
fi
./run.sh start
trap './run.sh stop' EXIT
dotnet test tests/Tests.vbproj -nologo
