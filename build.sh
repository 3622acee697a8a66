#!/usr/bin/env bash
# Builds every part and stand-in into dist/ (the install folder).
# "bash build.sh test" also builds and runs every test project under Mono and Xvfb.
set -eo pipefail
cd "$(dirname "$0")"
root=$PWD
dist=$root/dist
mkdir -p "$dist"
export MONO_IOMAP=all

# Stand-ins first: the parts reference them and find them beside themselves in dist/.
projects=(
  stubs/Regasm/Regasm.vbproj
  stubs/Extensibility/Extensibility.vbproj
  stubs/Office9/Office9.vbproj
  stubs/Outlook9/Outlook9.vbproj
  stubs/Redemption/Redemption.vbproj
  stubs/DWUpdateServiceLib/DWUpdateServiceLib.vbproj
  stubs/OutlookHost/OutlookHost.vbproj
  001_RegisterComponents/src/RegisterComponents.vbproj
  002_AutoProxySetup/src/AutoProxySetup.vbproj
  stubs/AlertPOP/AlertPOP.vbproj
  stubs/OptOutService/OptOutService.vbproj
  004_ANSMTPLib/src/ANSMTPLib.csproj
  stubs/ANSMTP/ANSMTP.csproj
  004_ANSMTPLib/example/ANSMTPExample.csproj
  003_AltaVel/src/AltaVel.vbproj
  005_TormeFen/src/TormeFen.vbproj
)
for p in "${projects[@]}"; do
  dotnet build "$p" -nologo -v q -clp:ErrorsOnly\;NoSummary -o "$dist"
done
# Native stand-ins for AltaVel's Windows DLLs: Mono finds lib<name>.so beside the program.
gcc -shared -fPIC -O2 -o "$dist/libwininet.so" stubs/wininet/wininet.c
gcc -shared -fPIC -O2 -pthread -o "$dist/libExpressHook.so" stubs/ExpressHook/ExpressHook.c

[ "${1:-}" = test ] || exit 0

tests=(
  tests/RegisterComponents.Tests/RegisterComponents.Tests.vbproj
  tests/AutoProxySetup.Tests/AutoProxySetup.Tests.vbproj
  tests/ANSMTPLib.Tests/ANSMTPLib.Tests.csproj
  tests/AltaVel.Tests/AltaVel.Tests.vbproj
  tests/TormeFen.Tests/TormeFen.Tests.vbproj
)
passed=0; failed=0
export HOME=$(mktemp -d)   # a throwaway registry under $HOME/.mono
for t in "${tests[@]}"; do
  out=$(dirname "$t")/bin
  dotnet build "$t" -nologo -v q -clp:ErrorsOnly\;NoSummary -o "$out"
  xunit=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
  dll=$out/$(basename "$t" | sed 's/\.[a-z]*proj$//').dll
  xvfb-run -a mono "$xunit" "$dll" -noappdomain -parallel none | tee /tmp/xunit.$$.log || true
  sum=$(grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' /tmp/xunit.$$.log | tail -1)
  if [ -z "$sum" ]; then failed=$((failed + 1)); echo "no result from $dll"; continue; fi
  total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$sum"); err=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$sum")
  fail=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$sum"); skip=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$sum")
  passed=$((passed + total - fail - skip)); failed=$((failed + fail + err))
done
rm -f /tmp/xunit.$$.log
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
