#!/bin/bash
# Builds (when needed) and starts the program in out/app, under Xvfb when no DISPLAY is set.
set -e
cd "$(dirname "$0")"
[ -f out/app/Eng4VbDemoV3PrinoRix.exe ] || dotnet build tests/Eng4VbDemoV3.Tests.vbproj -nologo -v q
cd out/app
export DSHENG_ROOT="$PWD" MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then exec mono Eng4VbDemoV3PrinoRix.exe; else exec xvfb-run -a mono Eng4VbDemoV3PrinoRix.exe; fi
