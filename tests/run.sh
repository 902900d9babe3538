#!/usr/bin/env bash
# Builds every test project and runs them under Mono with xunit's console runner.
# Prints xunit's summary, then one line "N passed, N failed". Run from the project's root: bash tests/run.sh
set -u
cd "$(dirname "$0")/.."
projects=$(ls tests/*/*.Tests.vbproj)
for p in $projects; do dotnet build "$p" -nologo -v q -clp:ErrorsOnly || exit 1; done
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
dlls=""
for p in $projects; do n=$(basename "$p" .vbproj); dlls="$dlls $(dirname "$p")/bin/Debug/net48/$n.dll"; done
out=$(mktemp -d)
xvfb-run -a mono "$runner" $dlls -noshadow -xml "$out/results.xml" ${XUNIT_ARGS:-}
rc=$?
sum() { grep -o "<assembly [^>]*" "$out/results.xml" | grep -o " $1=\"[0-9]*\"" | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}'; }
echo "$(sum passed) passed, $(sum failed) failed, $(sum skipped) skipped"
exit $rc
