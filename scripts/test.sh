#!/usr/bin/env bash
# Builds the tests and the example, starts the service as scripts/start.sh does, runs the tests through the client
# proxy under Mono, stops the service, and prints "N passed, N failed".
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
bash "$top/scripts/install.sh"
dotnet build "$top/tests/Tests.vbproj" -nologo -v q -clp:ErrorsOnly
dotnet build "$top/002_IBuySpySmartTagVBNetIBuySpyWebSe/example/Example.vbproj" -nologo -v q -clp:ErrorsOnly
bash "$top/scripts/start.sh" &
service=$!
trap 'kill $service; wait $service || true' EXIT
url=http://localhost/SmartTagSDKWebService/IBuySpyST.asmx
for _ in $(seq 120); do
    curl -sf -o /dev/null "$url?WSDL" && break
    sleep 2
done
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
status=0
mono "$runner" "$top/tests/bin/Debug/net48/Tests.dll" | tee /tmp/smarttag-tests.log || status=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/smarttag-tests.log |
    while read -r total errors failed skipped; do
        echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
    done
exit $status
