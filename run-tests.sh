#!/usr/bin/env bash
# Builds every project, then runs every test under Mono; closes with "N passed, N failed".
set -o pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build tests/Quasavel.Tests/Quasavel.Tests.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
OUT=tests/Quasavel.Tests/bin/Debug
stubs/native/build.sh "$OUT" || exit 1
# The installer finds RegAsm under %WINDIR%\Microsoft.NET\Framework: the stand-in's place here.
export WINDIR="$PWD/$OUT/Windows"
mkdir -p "$WINDIR/Microsoft.NET/Framework/v4.0.30319" && cp "$OUT/RegAsm.exe" "$WINDIR/Microsoft.NET/Framework/v4.0.30319/"
if [ -z "$DISPLAY" ]; then
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 & XVFB=$!
  export DISPLAY=:99; sleep 1
fi
export MONO_REGISTRY_PATH="$(mktemp -d)"
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
mono "$RUNNER" "$OUT/Quasavel.Tests.dll" -noshadow -parallel none | tee /tmp/xunit.out
RC=${PIPESTATUS[0]}
[ -n "$XVFB" ] && kill $XVFB
LINE=$(grep -aE "Total: [0-9]+" /tmp/xunit.out | tail -1)
TOTAL=$(echo "$LINE" | sed -E 's/.*Total: ([0-9]+).*/\1/'); FAILED=$(echo "$LINE" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
ERRORS=$(echo "$LINE" | sed -E 's/.*Errors: ([0-9]+).*/\1/'); SKIPPED=$(echo "$LINE" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
echo "$((TOTAL - FAILED - SKIPPED)) passed, $((FAILED + ERRORS)) failed"
exit $RC
