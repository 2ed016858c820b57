#!/usr/bin/env bash
# Builds everything (program, stand-ins, tests) into out/ and runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/mobserver.Tests.vbproj -nologo -v q -clp:ErrorsOnly
gcc -shared -fPIC -O2 -Wall -o out/libcoredll.so stubs/native/coredll.c -lpthread
gcc -shared -fPIC -O2 -Wall -o out/libmmtimer.so stubs/native/mmtimer.c
run=()
[ -n "${DISPLAY:-}" ] || run=(xvfb-run -a -s "-screen 0 800x600x24")
export COREDLL_WAVEOUT_FILE="$PWD/out/waveout.pcm"
cd out
set +e
"${run[@]}" mono xunit.console.exe mobserver.Tests.dll -parallel none -noappdomain "$@" | tee test.log
status=${PIPESTATUS[0]}
set -e
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' test.log | tail -1 |
  while read total errors failed skipped; do echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"; done
exit $status
