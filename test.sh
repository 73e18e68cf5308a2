#!/bin/bash
# Builds every project and runs the tests (xunit under Mono, with a virtual display and a
# registry of their own).
set -eo pipefail
cd "$(dirname "$0")"
dotnet build QuaneVel.sln -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
# A registry and a home (user settings, layouts) of the tests' own.
export MONO_REGISTRY_PATH=$(mktemp -d)
testhome=$(mktemp -d)
trap 'rm -rf "$MONO_REGISTRY_PATH" "$testhome"' EXIT
out=$(mktemp)
status=0
HOME="$testhome" xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/QuaneVel.Tests/bin/Debug/net48/QuaneVel.Tests.dll -noshadow 2>&1 | tee "$out" || status=$?
total=$(sed -n 's/.*Total: \([0-9]*\),.*/\1/p' "$out" | tail -1)
failed=$(sed -n 's/.*Errors: \([0-9]*\), Failed: \([0-9]*\),.*/\1 \2/p' "$out" | tail -1 | awk '{print $1+$2}')
echo "$((${total:-0} - ${failed:-0})) passed, ${failed:-0} failed"
exit $status
