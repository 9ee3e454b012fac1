#!/usr/bin/env bash
# Stand-in for serial cables: one socat pty pair per NAME, the program's end /dev/ttyNAME (so it shows in the
# program's port list), the device stand-in's end /tmp/ttyNAME.dev. A holder keeps the program's end open, so
# the pair outlives the program closing and reopening its port. Usage: stubs/cable.sh USB0 USB1 ...
set -eu
for name in "$@"; do
    pgrep -f "socat .*link=/dev/tty$name " >/dev/null && continue
    [ -L "/dev/tty$name" ] && rm -f "/dev/tty$name" "/tmp/tty$name.dev"    # links a dead cable left behind
    nohup socat pty,raw,echo=0,link="/dev/tty$name" pty,raw,echo=0,link="/tmp/tty$name.dev" >/dev/null 2>&1 &
    for _ in $(seq 50); do [ -e "/dev/tty$name" ] && [ -e "/tmp/tty$name.dev" ] && break; sleep 0.1; done
    nohup sleep infinity 3<"/dev/tty$name" >/dev/null 2>&1 &
done
