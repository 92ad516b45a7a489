#!/bin/sh
# Builds every project and runs every test under Mono; prints "N passed, N failed".
set -e
cd "$(dirname "$0")"
dotnet build Suite.slnx -nologo -v q
export MONO_IOMAP=all
RUNNER=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
set +e
xvfb-run -a -s "-noreset -screen 0 1280x1024x24" mono "$RUNNER" $(ls */tests/bin/Debug/net48/*.Tests.dll) -parallel none > test-output.txt 2>&1
cat test-output.txt
awk '/^ +[A-Za-z.]+Tests +Total:/ { gsub(",", ""); t += $3; e += $5; f += $7; s += $9 }
     END { printf "%d passed, %d failed\n", t - e - f - s, e + f; exit (t == 0 || e + f > 0) }' test-output.txt
