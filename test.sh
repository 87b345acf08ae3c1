#!/bin/bash
# Builds everything and runs all tests, with the stand-ins started first (see README).
set -e
cd "$(dirname "$0")"
bash stubs/start.sh
export MONO_IOMAP=all
xvfb-run -a dotnet test All.slnx
