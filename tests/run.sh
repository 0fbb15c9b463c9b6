#!/bin/bash
# Builds the whole project and runs the tests under Mono in an X display; ends with "N passed, N failed".
# Arguments go to the xunit runner (e.g. -class Integracao.Tests.LoginTests).
set -u
cd "$(dirname "$0")/.."
dotnet build Integracao.slnx -nologo -v q || exit 1
bash stubs/start.sh || exit 1
out=tests/Integracao.Tests/bin/Debug/net48
log=$(mktemp)
# The tests get a SQL Server stand-in of their own, on a new database made from the seed.
data=$(mktemp -d)
dotnet stubs/sqlserver/bin/Debug/net10.0/SqlServerStandIn.dll --port 14330 --data "$data" > "$data/log" 2>&1 &
sql=$!
trap 'kill $sql; rm -rf "$data"' EXIT
for i in $(seq 60); do (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null && break; sleep 1; done
printf 'Provider=SQLOLEDB.1;Persist Security Info=False;User ID=sa;Initial Catalog=taltatix2005;Data Source=127.0.0.1,14330\r\n' > "$out/TALTATIX.UDL"
# The tests run in the program's folder, as the start runs the program (it reads TALTATIX.UDL there).
# MONO_DEBUG=no-gdb-backtrace: a native crash ends the run at once instead of hanging in Mono's crash dump.
(cd "$out" && PATH="$OLDPWD/stubs/windows:$PATH" LANG=pt_BR.UTF-8 MONO_IOMAP=all MONO_DEBUG=no-gdb-backtrace xvfb-run -a -s "-screen 0 1280x1024x24" mono xunit.console.exe Integracao.Tests.dll -noappdomain -noshadow "$@") 2>&1 | tee "$log"
read -r total errors failed skipped < <(grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$log" | tail -1 | tr -dc '0-9 ' | awk '{print $1, $2, $3, $4}')
total=${total:-0}; errors=${errors:-1}; failed=${failed:-0}; skipped=${skipped:-0}
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
rm -f "$log"
[ "$total" -gt 0 ] && [ "$failed" -eq 0 ] && [ "$errors" -eq 0 ]
