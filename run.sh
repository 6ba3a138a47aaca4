#!/bin/bash
# ./run.sh       builds Analog1 and starts it against the radio stand-in (stubs/Radio) over a
#                socat pty pair; choose the port /tmp/analog1-pc in the port dialog the first time.
# ./run.sh test  builds and runs the tests against a copy of the stand-in's memory file.
set -e
cd "$(dirname "$0")"
MEMORY=stubs/memory.txt
PROJECT=src/Analog1.vbproj
[ "$1" = test ] && PROJECT=tests/Tests.vbproj && MEMORY=/tmp/analog1-memory.txt && cp stubs/memory.txt $MEMORY
dotnet build -nologo -v q $PROJECT
dotnet build -nologo -v q stubs/Radio/Radio.vbproj
gcc -shared -fPIC -o /tmp/analog1-shim.so stubs/serialshim.c -ldl
trap 'kill $(jobs -p) 2>/dev/null' EXIT
# The pair the tests answer on themselves is started for the tests alone.
PAIRS=analog1; [ "$1" = test ] && PAIRS="analog1 analog1-test"
for P in $PAIRS; do
  rm -f /tmp/$P-pc /tmp/$P-radio
  socat pty,raw,echo=0,link=/tmp/$P-pc pty,raw,echo=0,link=/tmp/$P-radio &
  while [ ! -e /tmp/$P-radio ]; do sleep 0.1; done
done
mono stubs/Radio/bin/Debug/net48/Radio.exe /tmp/analog1-radio $MEMORY &
if [ "$1" = test ]; then
  xvfb-run -a env LD_PRELOAD=/tmp/analog1-shim.so mono \
    ~/.nuget/packages/nunit.consolerunner/3.22.0/tools/nunit3-console.exe \
    tests/bin/Debug/net48/Tests.dll --inprocess --noresult
else
  echo "Port to choose in the port dialog: /tmp/analog1-pc"
  X=; [ -z "$DISPLAY" ] && X="xvfb-run -a"
  $X env LD_PRELOAD=/tmp/analog1-shim.so mono src/bin/Debug/net48/Analog1.exe
fi
