#!/usr/bin/env bash
# The test command: restores and builds valroLia.sln, runs every test assembly below under Mono
# with xunit's console runner and ends with one line "N passed, N failed" over all of them.
# A new test assembly is one more line in TESTS.
cd "$(dirname "$0")"
TESTS=(
  tests/LibraryTests/bin/Debug/net48/LibraryTests.dll
)
dotnet build valroLia.sln -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
PKGS=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
RUNNER="$PKGS/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
passed=0; failed=0
for t in "${TESTS[@]}"; do
  xml=$(mktemp)
  mono "$RUNNER" "$t" -noshadow -nologo -xml "$xml"
  counts=$(grep -o '<assembly [^>]*>' "$xml" | sed -E 's/.* passed="([0-9]+)" failed="([0-9]+)".* errors="([0-9]+)".*/\1 \2 \3/')
  if [ -z "$counts" ]; then failed=$((failed + 1)); else
    set -- $counts; passed=$((passed + $1)); failed=$((failed + $2 + $3)); fi
  rm -f "$xml"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
