#!/usr/bin/env bash
# 範例程式: 建置, 啟動 SQL Server 替代伺服器 (新資料庫), 寫入範例資料 (seed), 再啟動登入畫面 valsanor.exe。
# 以 demo / Demo#2026 登入, 主目錄「範例程式」的各項即以 job= 參數自程式庫下載並啟動 sdexample.exe。
set -euo pipefail
cd "$(dirname "$0")/../.."
export MONO_IOMAP=all
export TEMP=${TEMP:-/tmp}
port=${SQLSTUB_PORT:-14330}
for p in garvavan.ap/garvavanap.vbproj stubs/SqlServer/sqlstub.vbproj examples/sdexample/sdexample.vbproj examples/sdexample/seed/seed.vbproj; do
    dotnet build "$p" -nologo -v q > /dev/null
done
work=$(mktemp -d)
mono stubs/SqlServer/bin/Debug/sqlstub.exe "$port" "$work/garvavan.db" garvavan.ap/garvavan.sql > "$work/sqlstub.log" 2>&1 &
stub=$!
trap 'kill $stub 2>/dev/null || true' EXIT
sleep 2
mono examples/sdexample/seed/bin/Debug/seed.exe "$port" examples/sdexample/bin/Debug "$work/statislist.xml"
app=$(pwd)/garvavan.ap/bin/Debug/valsanor.exe
cd "$work" && mono "$app"
