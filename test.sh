#!/usr/bin/env bash
# The test command: restores and builds valroLia.sln, starts the SQL Server and web stand-ins on
# their own ports with a fresh database, runs every test assembly below under Mono with xunit's
# console runner and ends with one line "N passed, N failed" over all of them.
# A new test assembly is one more line in TESTS. Tests reach the stand-ins through
# VALROLIA_TEST_SQL (a connection string) and VALROLIA_TEST_WEB (the web stand-in's base address).
cd "$(dirname "$0")"
TESTS=(
  tests/LibraryTests/bin/Debug/net48/LibraryTests.dll
  tests/garmeLix.Tests/bin/Debug/net48/garmeLix.Tests.dll
)
dotnet build valroLia.sln -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
PKGS=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
RUNNER="$PKGS/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
SQLPORT=${TEST_SQL_PORT:-14335}; WEBPORT=${TEST_WEB_PORT:-5445}
work=$(mktemp -d)
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$SQLPORT" "$work/test.sqlite" >"$work/sql.log" 2>&1 &
pids=$!
stubs/WebApi/make-cert.sh >/dev/null
dotnet stubs/WebApi/bin/Debug/net10.0/WebApi.dll --urls "https://127.0.0.1:$WEBPORT" \
  --Kestrel:Certificates:Default:Path="$PWD"/stubs/WebApi/certs/server.pem \
  --Kestrel:Certificates:Default:KeyPath="$PWD"/stubs/WebApi/certs/server.key \
  --SqlServer=127.0.0.1,$SQLPORT --StateDir="$work/web" --SmtpPort=$((WEBPORT + 1)) >"$work/web.log" 2>&1 &
pids="$pids $!"
trap 'kill $pids 2>/dev/null; rm -rf "$work"' EXIT
for port in $SQLPORT $WEBPORT; do
  for i in $(seq 60); do (echo >/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.5; done
done
export VALROLIA_TEST_SQL="Server=127.0.0.1,$SQLPORT;Database=ctxDemo;User Id=ctxapp;Password=ctxapp;Encrypt=False;TrustServerCertificate=True"
export VALROLIA_TEST_WEB="https://127.0.0.1:$WEBPORT/"
passed=0; failed=0
for t in "${TESTS[@]}"; do
  xml=$(mktemp)
  # No display: a message box the program shows on an error path can't wait for a click.
  env -u DISPLAY mono "$RUNNER" "$t" -noshadow -nologo -xml "$xml"
  counts=$(grep -o '<assembly [^>]*>' "$xml" | sed -E 's/.* passed="([0-9]+)" failed="([0-9]+)".* errors="([0-9]+)".*/\1 \2 \3/')
  if [ -z "$counts" ]; then failed=$((failed + 1)); else
    set -- $counts; passed=$((passed + $1)); failed=$((failed + $2 + $3)); fi
  rm -f "$xml"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
