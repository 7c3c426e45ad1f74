#!/usr/bin/env bash
# Builds every part and stand-in in dependency order, then runs every test under Mono.
# Run it under Xvfb with MONO_IOMAP=all (see README.md and .ci/run).
set -euo pipefail
cd "$(dirname "$0")"
projects=(
  stubs/RevitAPI/RevitAPI.csproj
  stubs/Host/Host.csproj
  stubs/AddIns/AddIns.vbproj
  stubs/AshraeViewer/AshraeViewer.vbproj
  stubs/SiteKeyRegister/SiteKeyRegister.vbproj
  004_RevitGARRILOR/src/RevitGARRILOR.vbproj
  001_DaltaZa/src/DaltaZa.vbproj
  002_RevitGARRILOR/src/Ribbon.csproj
  003_RFInstallManager/src/RFInstallManager/RFInstallManager.csproj
  004_RevitGARRILOR/tests/BridgeTests.vbproj
  001_DaltaZa/tests/DaltaZaTests.vbproj
  002_RevitGARRILOR/tests/RibbonTests.csproj
  003_RFInstallManager/tests/InstallManagerTests.csproj
)
for p in "${projects[@]}"; do
  dotnet build "$p" -nologo -v q -clp:ErrorsOnly
done
[ "${1:-}" = "--no-tests" ] && exit 0
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
# The parts write under MyDocuments ($HOME) and ApplicationData ($HOME/.config): the tests get a
# fresh home of their own.
export HOME=$(mktemp -d)
out=$(mktemp)
set +e
mono "$runner" \
  004_RevitGARRILOR/tests/bin/Debug/net48/BridgeTests.dll \
  001_DaltaZa/tests/bin/Debug/net48/DaltaZaTests.dll \
  002_RevitGARRILOR/tests/bin/Debug/net48/RibbonTests.dll \
  003_RFInstallManager/tests/bin/Debug/net48/InstallManagerTests.dll \
  -noshadow | tee "$out"
rc=${PIPESTATUS[0]}
# The runner's grand total as one plain line: total, errors, failed, skipped.
awk '/GRAND TOTAL:/ { print "tests: " $3-$4-$5-$6 " passed, " $4+$5 " failed, " $6 " skipped" }' "$out"
exit $rc
