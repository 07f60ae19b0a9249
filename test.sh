#!/usr/bin/env bash
# Builds everything (the device stand-in, the stubs, 001, 002 and the test projects) and runs all tests under Mono.
# Prints the runner's results and a closing line "N passed, N failed"; exits non-zero when anything fails.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=C.UTF-8 LD_LIBRARY_PATH=$PWD/stubs/device LD_PRELOAD=$PWD/stubs/serialport/libptylines.so:$PWD/stubs/cepaths/libcepaths.so PATH=$PWD/stubs/ceprograms:$PATH
status=0
gcc -shared -fPIC -O2 -o stubs/device/libadp600device.so stubs/device/adp600device.c -lm -lpthread || status=1
gcc -shared -fPIC -O2 -o stubs/serialport/libptylines.so stubs/serialport/ptylines.c -ldl || status=1
gcc -shared -fPIC -O2 -o stubs/cepaths/libcepaths.so stubs/cepaths/cepaths.c -ldl || status=1
for p in stubs/*/*.vbproj; do dotnet build "$p" -nologo -v:q -clp:ErrorsOnly || status=1; done
tests=(001_NetworkUserAuthenticator/tests/NetworkUserAuthenticator.Tests.vbproj)
[ -f 002_ADP600/tests/ADP600.Tests.vbproj ] && tests+=(002_ADP600/tests/ADP600.Tests.vbproj)
passed=0; failed=0; summary=""
# the program's module state makes STATS.SDF under /SDMemory as soon as a test touches it: the storage must be there
bash 002_ADP600/data/install.sh > /dev/null || status=1
for p in "${tests[@]}"; do
  if ! dotnet build "$p" -nologo -v:q -clp:ErrorsOnly; then status=1; failed=$((failed+1)); continue; fi
  runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
  dll=$(dirname "$p")/bin/Debug/net48/$(basename "$p" .vbproj).dll
  # one process for each test class (tests/<Class>.vb), so a program a failed test left running can't touch the next
  for c in $(cd "$(dirname "$p")" && ls *Tests.vb | sed 's/\.vb$//'); do
    xml=$(mktemp); out=$(mktemp)
    # each run has a network of its own with loopback only, so the servers the tests start (001 on port 23, the
    # instrument's TCP server, the directory, printer and LIMS listeners) are reached on this machine alone;
    # forms need a display: the tests run under Xvfb
    timeout 900 unshare -n sh -c 'ip link set lo up && exec "$0" "$@"' \
      xvfb-run -a -s "-screen 0 1024x900x24" mono "$runner" "$dll" -noshadow -class "$(basename "$p" .vbproj).$c" -xml "$xml" 2>&1 | tee "$out"
    rc=${PIPESTATUS[0]}; [ "$rc" -eq 0 ] || status=1
    p_=$(grep -o 'passed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9); f_=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
    passed=$((passed+${p_:-0})); failed=$((failed+${f_:-0}))
    summary+="$c: ${p_:-0} passed, ${f_:-0} failed (exit $rc)"$'\n'
    # a run that left no results (a crash, the time limit) counts as one failure; its last lines say why
    [ -n "$p_" ] || { status=1; failed=$((failed+1)); summary+="$c left no results; its last lines:"$'\n'"$(grep -v '^ *at \|X11 Error\|^  *Error:\|Request:\|Resource ID:\|Serial:\|Hwnd:\|Control:' "$out" | tail -25)"$'\n'; }
    # each failure with the first lines of its message
    fails=$(grep -A4 '\[FAIL\]' "$out" | grep -v '^--$\|Stack Trace:\|^ *at ' | sed 's/^ */  /'); [ -z "$fails" ] || summary+="$fails"$'\n'
    rm -f "$out"
    pkill -f 'socat pty,raw,echo=0,link=COM2 ' # the COM2 line a test class made
  done
done
[ "$failed" -eq 0 ] || status=1
printf '%s' "$summary"
echo "$passed passed, $failed failed"
exit $status
