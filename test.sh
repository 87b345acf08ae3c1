#!/bin/bash
# Builds everything and runs all tests, with the stand-ins started first (see README).
set -e
cd "$(dirname "$0")"
export MSBUILDDISABLENODEREUSE=1 DOTNET_CLI_USE_MSBUILD_SERVER=0 UseSharedCompilation=false
bash stubs/start.sh
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test All.slnx
