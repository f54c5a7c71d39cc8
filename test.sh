#!/usr/bin/env bash
# Builds the solution, then runs every test project (*/tests/*.??proj) under Xvfb.
# Ends with one line "N passed, N failed" summed over all of them; exits non-zero on any failure.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
passed=0; failed=0
if ! dotnet build Build.sln -nologo -clp:ErrorsOnly; then
  echo "0 passed, 1 failed"; exit 1
fi
for proj in */tests/*.csproj */tests/*.vbproj; do
  [ -e "$proj" ] || continue
  results="$(dirname "$proj")/TestResults"
  rm -rf "$results"
  xvfb-run -a dotnet test "$proj" -nologo --logger "trx;LogFileName=r.trx" --results-directory "$results"
  counters=$(grep -o '<Counters[^>]*>' "$results/r.trx" 2>/dev/null)
  p=$(echo "$counters" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
  f=$(echo "$counters" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
  if [ -z "$p" ]; then f=1; p=0; fi
  passed=$((passed + p)); failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
