#!/usr/bin/env bash
# Installs what a new machine lacks, builds everything and runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
pkgs="mono-runtime libmono-system-windows-forms4.0-cil libmono-system-design4.0-cil libmono-system-drawing-design4.0-cil
 libmono-system-xml-linq4.0-cil libmono-system-data4.0-cil libmono-system-runtime-serialization4.0-cil
 libmono-system-runtime-serialization-formatters-soap4.0-cil libmono-system-runtime4.0-cil xvfb xauth libgdiplus gcc"
missing=$(for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $missing
fi
dotnet build TPDx.slnx -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
export MONO_IOMAP=all
log=$(mktemp)
status=0
xvfb-run -a mono "$runner" tests/bin/Debug/net48/TPDx.Tests.dll --inprocess --noresult "$@" | tee "$log" || status=$?
sed -n 's/^ *Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' "$log"
exit $status
