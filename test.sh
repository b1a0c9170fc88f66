#!/bin/bash
# Builds the whole solution (program, stubs, tests) and runs the xunit tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export TEMP="${TEMP:-/tmp}"   # the printing writes its page files under %TEMP%
mkdir -p ~/Desktop            # the prints and the formal-check log go on the Desktop
dotnet build Spesometro2017.sln
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
    tests/Spesometro2017.Tests/bin/Debug/net48/Spesometro2017.Tests.dll -noshadow -xml tests/results.xml
python3 -c "import xml.etree.ElementTree as E; a=E.parse('tests/results.xml').getroot().find('assembly'); print(a.get('passed')+' passed, '+a.get('failed')+' failed, '+a.get('skipped')+' skipped')"
