#!/bin/bash
# Builds the program, the stand-ins and the tests, then runs every test under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
dotnet build tests/Eng4VbDemoV3.Tests.vbproj -nologo -v q
runner=$(ls ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
mkdir -p out/tmp
rc=0
TMPDIR=$PWD/out/tmp MONO_IOMAP=all xvfb-run -a mono "$runner" out/tests/Eng4VbDemoV3.Tests.dll --noresult --labels=Before || rc=$?
exit $rc
