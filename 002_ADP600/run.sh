#!/bin/bash
# Starts 002 (ADP600) here, once built (see the README). It first sets up what the instrument itself holds:
# the device stand-in, the storage /SDMemory/ADP600 (data/install.sh), the registry (data/registry.sh), the
# Windows CE programs the code starts (stubs/ceprograms) and the serial port COM2, a pseudo-terminal whose
# other end is $ADP600_COM2 (default /tmp/adp600-com2). Runs under Xvfb when no DISPLAY is set.
set -euo pipefail
cd "$(dirname "$0")/.."
repo=$PWD
bin=$repo/002_ADP600/src/bin/Debug/net48
com2=${ADP600_COM2:-/tmp/adp600-com2}

[ stubs/device/libadp600device.so -nt stubs/device/adp600device.c ] ||
	gcc -shared -fPIC -O2 -o stubs/device/libadp600device.so stubs/device/adp600device.c -lm -lpthread
[ stubs/serialport/libptylines.so -nt stubs/serialport/ptylines.c ] ||
	gcc -shared -fPIC -O2 -o stubs/serialport/libptylines.so stubs/serialport/ptylines.c -ldl
[ stubs/cepaths/libcepaths.so -nt stubs/cepaths/cepaths.c ] ||
	gcc -shared -fPIC -O2 -o stubs/cepaths/libcepaths.so stubs/cepaths/cepaths.c -ldl
bash 002_ADP600/data/install.sh
bash 002_ADP600/data/registry.sh
install -D -m 755 "stubs/ceprograms/Software Update.exe" "/SDMemory/Tools/Software Update.exe"
install -D -m 755 stubs/ceprograms/cerdisp.exe /Windows/cerdisp.exe
export PATH=$repo/stubs/ceprograms:$PATH

# The program opens COM2 in its working folder.
rm -f "$bin/COM2" "$com2"
socat pty,raw,echo=0,link="$bin/COM2" pty,raw,echo=0,link="$com2" &
socatpid=$!
trap 'kill $socatpid 2>/dev/null' EXIT
for i in $(seq 50); do [ -e "$bin/COM2" ] && [ -e "$com2" ] && break; sleep 0.1; done

cd "$bin"
export MONO_IOMAP=all LANG=C.UTF-8 LD_LIBRARY_PATH=$repo/stubs/device${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}
run=(env LD_PRELOAD=$repo/stubs/serialport/libptylines.so:$repo/stubs/cepaths/libcepaths.so mono ADP600.exe "$@")
# The instrument serves port 23 on its Ethernet address and broadcasts LIMS output. Unless this shell's network
# already is a namespace of its own, it runs in a new one with the README's Ethernet (eth0 192.168.0.10/24 and a
# default route on a veth pair whose both ends stay inside), so nothing it sends leaves this machine. The machine's
# network is PID 1's or, where that can't be read (a sandbox's PID 1), that of PID 2, kthreadd: kernel threads are
# always in the first network. Where neither can be read the shell is taken to be in the machine's network.
machine=$(readlink /proc/1/ns/net || readlink /proc/2/ns/net || readlink /proc/self/ns/net) 2>/dev/null
[ "$(readlink /proc/self/ns/net)" != "$machine" ] || run=(unshare -n sh -c 'ip link set lo up && ip link add eth0 type veth peer name eth0pc &&
	ip addr add 192.168.0.10/24 dev eth0 && ip link set eth0 up && ip link set eth0pc up && ip route add default dev eth0 && exec "$0" "$@"' "${run[@]}")
if [ -n "${DISPLAY:-}" ]; then "${run[@]}"; else xvfb-run -a -s "-screen 0 1024x1024x24" "${run[@]}"; fi
