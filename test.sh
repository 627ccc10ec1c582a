#!/usr/bin/env bash
# Builds the program, the C# library, the stand-ins and the tests, then runs every test under Mono.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build PelbeTor.slnx -c Debug
export MONO_IOMAP=all LANG=es_ES.UTF-8
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
log=$(mktemp)
status=0
# A new home keeps the saved settings of one run from the next.
HOME=$(mktemp -d) mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/PELBETOR.Tests/bin/Debug/net48/PELBETOR.Tests.dll \
    tests/PelbeTor.Library.Tests/bin/Debug/net48/PelbeTor.Library.Tests.dll -parallel none -noshadow \
    | tee "$log" || status=$?
# The runner's per-assembly totals, summed into one closing line.
awk -F'[:,]' '/Total:/ { t += $2; e += $4; f += $6; s += $8 }
    END { printf "%d passed, %d failed, %d skipped\n", t - e - f - s, e + f, s }' "$log"
exit $status
