#!/bin/bash
# Builds the program, its stand-ins and the tests, and runs every test with Mono under Xvfb, on
# a machine of its own in RUN_DIR (registry, DMI data, record, certificate store). Ends with the
# line "N passed, N failed". Arguments go to the NUnit console (--where "test =~ Name").
set -e
export RUN_DIR="${RUN_DIR:-/tmp/registration-tests}"
rm -rf "$RUN_DIR"
source "$(dirname "$0")/../stubs/env.sh"
dotnet build "$root/tests/Registration.Tests.vbproj" -nologo -v q -clp:ErrorsOnly
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
export HOME="$RUN_DIR/home" TOKEN_DIR="$RUN_DIR/token"
mkdir -p "$HOME" "$TOKEN_DIR"
bash "$root/stubs/install-clip.sh" "http://127.0.0.1:$REGSERVER_PORT"
cd "$root/bin"
status=0
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" Registration.Tests.dll --workers=1 --timeout=120000 \
  --result="$RUN_DIR/TestResult.xml" "$@" || status=$?
sed -n 's/.*<test-run [^>]* passed="\([0-9]*\)" failed="\([0-9]*\)".*/\1 passed, \2 failed/p' "$RUN_DIR/TestResult.xml"
exit $status
