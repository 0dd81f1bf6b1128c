#!/bin/bash
# Runs a command with the stand-ins: the Kerberos realm (Windows logon), the SQL Server stand-in on
# 127.0.0.1:1433 with a new data folder, the sqlcmd stand-in on PATH, and Xvfb when there is no display.
stubs=$(cd "$(dirname "$0")" && pwd)
dotnet build -v q "$stubs/SqlServer" && dotnet build -v q "$stubs/Sqlcmd" || exit 1
. "$stubs/kerberos.sh" 2>/dev/null || exit 1
export PATH=$stubs:$PATH
data=$(mktemp -d)
mono "$stubs/SqlServer/bin/Debug/net48/SqlServer.exe" "$data" &
server=$!
if [ -z "$DISPLAY" ]; then
  Xvfb :77 -screen 0 1024x768x24 >/dev/null 2>&1 &
  display=$!
  export DISPLAY=:77
fi
sleep 2
"$@"
status=$?
kill $server $display 2>/dev/null
rm -rf "$data"
exit $status
