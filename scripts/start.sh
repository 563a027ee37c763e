#!/usr/bin/env bash
# Builds and starts the web service at http://localhost/SmartTagSDKWebService/IBuySpyST.asmx:
# MariaDB with the schema loaded anew, the SQL Server stand-in (stubs/), fastcgi-mono-server4 and
# nginx. It stays up until stopped (Ctrl+C or TERM), and then stops all it started.
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
run=/tmp/smarttag-run
bash "$top/scripts/install.sh"
dotnet build "$top/001_SmartTagSDKWebService/src/SmartTagSDKWebService.vbproj" -nologo -v q -clp:ErrorsOnly
dotnet build "$top/stubs/SqlServerStandIn/SqlServerStandIn.vbproj" -nologo -v q -clp:ErrorsOnly -o "$run/standin"
mkdir -p "$run/tmp"
pids=()
stop() {
    kill "${pids[@]}" 2>/dev/null || true
    wait 2>/dev/null || true
    service mariadb stop >/dev/null 2>&1 || true
}
trap stop EXIT
trap 'exit 0' INT TERM
service mariadb start >/dev/null
mariadb < "$top/001_SmartTagSDKWebService/src/SmartTagSDK_SQL.sql"
dotnet "$run/standin/SqlServerStandIn.dll" &
pids+=($!)
# Integrated Security: gss-ntlmssp makes the NTLM token from the stand-in's credentials file.
export NTLM_USER_FILE="$top/stubs/ntlm_user"
fastcgi-mono-server4 --applications="/SmartTagSDKWebService:$top/001_SmartTagSDKWebService/src" \
    --socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
pids+=($!)
nginx -p "$run" -c "$top/scripts/nginx.conf" &
pids+=($!)
echo "Serving http://localhost/SmartTagSDKWebService/IBuySpyST.asmx (Ctrl+C stops it)"
wait
