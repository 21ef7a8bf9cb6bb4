#!/usr/bin/env bash
# The start command: builds (incrementally) the program and the stand-ins, starts the SQL Server stand-in and the web
# stand-in, points the program's config file (garmeLix.exe.config) at them, runs valroLia under
# Mono with MONO_IOMAP=all (under xvfb-run when there is no display) and stops the stand-ins when
# the program exits. The database file and the web stand-in's state are kept in VALROLIA_STATE
# (default ~/.local/share/valroLia), so a second start finds what the first one left.
# Ports: VALROLIA_SQL_PORT (14333), VALROLIA_WEB_PORT (5443), VALROLIA_SMTP_PORT (2525).
set -e
cd "$(dirname "$0")"
SQLPORT=${VALROLIA_SQL_PORT:-14333}; WEBPORT=${VALROLIA_WEB_PORT:-5443}; SMTPPORT=${VALROLIA_SMTP_PORT:-2525}
state=${VALROLIA_STATE:-$HOME/.local/share/valroLia}
app=004_garmeLix/src/bin/Debug/net48
sql=stubs/SqlServer/bin/Release/net10.0/SqlServer.dll
web=stubs/WebApi/bin/Release/net10.0/WebApi.dll
dotnet build 004_garmeLix/src/garmeLix.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build -c Release stubs/SqlServer/SqlServer.csproj -nologo -v q -clp:ErrorsOnly
dotnet build -c Release stubs/WebApi/WebApi.csproj -nologo -v q -clp:ErrorsOnly
mkdir -p "$state"

# Every address in the config file's appSettings names the web stand-in: its port is set here.
sed -i -E "/<add key=\"ctx/ s#127\.0\.0\.1:[0-9]+#127.0.0.1:$WEBPORT#" $app/garmeLix.exe.config

# Printing under Mono needs a printer: a PDF queue (cups-pdf, output in ~/PDF), made the default when none is set up.
if command -v lpadmin >/dev/null && ! lpstat -d 2>/dev/null | grep -q "^system default destination"; then
  pgrep -x cupsd >/dev/null || cupsd || true
  lpstat -d 2>/dev/null | grep -q "^system default destination" ||
    { lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd; lpadmin -d PDF; } || true
fi

dotnet $sql "$SQLPORT" "$state/ctxDemo.sqlite" >"$state/sql.log" 2>&1 &
pids=$!
trap 'kill $pids 2>/dev/null' EXIT
WEBAPI_PORT=$WEBPORT stubs/WebApi/start.sh --SqlServer=127.0.0.1,$SQLPORT --StateDir="$state/web" \
  --SmtpPort=$SMTPPORT >"$state/web.log" 2>&1 &
pids="$pids $!"
for port in $SQLPORT $WEBPORT; do
  for i in $(seq 120); do (echo >/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.5; done
done

cd $app
export MONO_IOMAP=all
# The program works in pounds and day-first dates: a bare C locale gets en-GB.
loc=${LC_ALL:-$LANG}
case "$loc" in ""|C|C.*|POSIX) loc=en_GB.UTF-8 ;; esac
if [ -n "$DISPLAY" ]; then
  LC_ALL=$loc mono garmeLix.exe "$@"
else
  LC_ALL=$loc xvfb-run -a -s "-screen 0 1600x1000x24" mono garmeLix.exe "$@"
fi
