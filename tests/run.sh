#!/usr/bin/env bash
# Builds everything, starts the SQL Server stand-in on a fresh database, runs the tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
# cupsd and lpadmin live in sbin, which a caller's PATH may lack
export PATH="$PATH:/usr/local/sbin:/usr/sbin:/sbin"
# Chinese text in files written with the system encoding (CSV): a UTF-8 locale whatever the caller has
export LC_ALL=C.UTF-8
work=$(mktemp -d)
# The programs' work folder (common.getWorkPath): a fresh one, not shared with other runs
export TEMP=${TEMP:-$work/tmp}
mkdir -p "$TEMP"
# The desktop (建立桌面捷徑 writes its shortcut there): a folder of this run
export XDG_DESKTOP_DIR=$work/desktop
mkdir -p "$XDG_DESKTOP_DIR"
dotnet build tests/tests.vbproj -nologo -v q
dotnet build stubs/SqlServer/sqlstub.vbproj -nologo -v q
dotnet build tests/storeprog/storeprog.vbproj -nologo -v q
dotnet build stubs/Smtp/smtpsink.vbproj -nologo -v q
dotnet build examples/sdexample/sdexample.vbproj -nologo -v q
# Printer stand-in for print preview (Mono needs an installed printer): CUPS with Debian's cups-pdf
if command -v cupsd >/dev/null && ! lpstat -d 2>/dev/null | grep -q "destination:"; then
  lpstat -r 2>/dev/null | grep -q "is running" || /usr/sbin/cupsd
  for i in 1 2 3 4 5; do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
  lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_noopt.ppd 2>/dev/null && lpadmin -d PDF
fi
export SQLSTUB_PORT=${SQLSTUB_PORT:-14330}
mono stubs/SqlServer/bin/Debug/sqlstub.exe $SQLSTUB_PORT "$work/garvavan.db" garvavan.ap/garvavan.sql > "$work/sqlstub.log" 2>&1 &
stub=$!
# SMTP stand-in: keeps each message in $SMTPSINK_DIR; its certificate (for STARTTLS) is trusted in a config folder of this run only
export SMTPSINK_PORT=${SMTPSINK_PORT:-$((SQLSTUB_PORT + 1000))} SMTPSINK_DIR="$work/mail" XDG_CONFIG_HOME="$work/config"
mono stubs/Smtp/bin/Debug/smtpsink.exe $SMTPSINK_PORT "$SMTPSINK_DIR" > "$work/smtpsink.log" 2>&1 &
sink=$!
trap 'kill $stub $sink 2>/dev/null || true' EXIT
# both stand-ins say when they listen
for i in $(seq 300); do grep -q listening "$work/sqlstub.log" && grep -q listening "$work/smtpsink.log" && break; sleep 0.2; done
cert-sync --quiet --user "$SMTPSINK_DIR/smtpsink.crt"
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
# -verbose names each test as it starts; TESTS_FILTER (e.g. "-class tests.MenuTests") runs a part; timeout ends a run that still hangs (tests/Watchdog.vb closes windows left open)
timeout -k 30 1800 xvfb-run -a mono "$runner" tests/bin/Debug/tests.dll -parallel none -verbose ${TESTS_FILTER:-} | tee "$work/xunit.log"
rc=${PIPESTATUS[0]}
set -e
sum=$(grep -E 'Total: [0-9]+' "$work/xunit.log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$sum"); failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$sum"); errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$sum")
echo "$((total - failed - errors)) passed, $((failed + errors)) failed"
exit $rc
