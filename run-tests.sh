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
  N=99; while [ -e /tmp/.X$N-lock ]; do N=$((N + 1)); done
  Xvfb :$N -screen 0 1280x1024x24 >/dev/null 2>&1 & XVFB=$!
  export DISPLAY=:$N; sleep 1
fi
export MONO_REGISTRY_PATH="$(mktemp -d)"
# Tests start their own service stand-ins; none talks to a service already running here.
export QUASAVEL_CHANNEL="ipc://QuasavelTests$$/Channel"
LOG=$(mktemp)
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
timeout 1800 mono "$RUNNER" "$OUT/Quasavel.Tests.dll" -noshadow -parallel none | tee "$LOG"
RC=${PIPESTATUS[0]}
[ -n "$XVFB" ] && kill $XVFB
LINE=$(grep -aE "Total: [0-9]+" "$LOG" | tail -1)
TOTAL=$(echo "$LINE" | sed -E 's/.*Total: ([0-9]+).*/\1/'); FAILED=$(echo "$LINE" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
ERRORS=$(echo "$LINE" | sed -E 's/.*Errors: ([0-9]+).*/\1/'); SKIPPED=$(echo "$LINE" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
echo "$((TOTAL - FAILED - SKIPPED)) passed, $((FAILED + ERRORS)) failed"
exit $RC
