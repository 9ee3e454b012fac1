#!/usr/bin/env bash
# Starts the serial device stand-ins, each on its own virtual cable (stubs/cable.sh), and builds what they and
# the program need (stubs/devices -> Devices.exe, stubs/ptyserial.c -> stubs/ptyserial.so). Ports the program
# sees, and what answers on them:
#   /dev/ttyUSB0  WSL868 868 MHz dongle    stubs/devices/Wsl868Device.vb
#   /dev/ttyUSB1  GSM modem                stubs/devices/GsmDevice.vb
#   /dev/ttyUSB2  BITxxRM radio modem      stubs/devices/BitxxrmDevice.vb
#   /dev/ttyUSB4  WSL868 dongle in M-Bus mode, sending a MAD meter telegram (1000 L)
#   /dev/ttyUSB3  XBee module              stubs/devices/XBeeDevice.vb
#   /dev/ttyS1    RS232 peer, TM/TC        stubs/devices/Rs232Device.vb Tmtc
#   /dev/ttyS2    RS232 peer, HDLC         stubs/devices/Rs232Device.vb Hdlc
# The stand-ins run in the background (log /tmp/ttyNAME.dev.log); running the script again restarts them with
# fresh state. "stubs/start-devices.sh stop" stops them (the cables stay).
set -eu
cd "$(dirname "$0")/.."
exe=stubs/devices/bin/Debug/net48/Devices.exe
stop() { # NAME: stops the stand-in this script started on that cable, if it still runs
    local pid
    pid=$(cat "/tmp/tty$1.dev.pid" 2>/dev/null) || return 0
    grep -qs Devices.exe "/proc/$pid/cmdline" && kill "$pid"
    rm -f "/tmp/tty$1.dev.pid"
}
start() { # NAME Kind [argument]
    local name=$1
    shift
    stubs/cable.sh "$name"
    stop "$name"
    nohup mono "$exe" "$@" >"/tmp/tty$name.dev.log" 2>&1 < /dev/null &
    echo $! >"/tmp/tty$name.dev.pid"
}
if [ "${1:-}" = stop ]; then
    for name in USB0 USB1 USB2 USB3 USB4 S1 S2; do stop "$name"; done
    exit 0
fi
[ -f stubs/ptyserial.so ] || gcc -shared -fPIC -o stubs/ptyserial.so stubs/ptyserial.c -ldl
if [ ! -f "$exe" ] || [ -n "$(find stubs/devices -name '*.vb*' -newer "$exe")" ]; then
    dotnet build -nologo -v q stubs/devices/Devices.vbproj >/dev/null
fi
start USB0 Wsl868 /tmp/ttyUSB0.dev
start USB1 Gsm /tmp/ttyUSB1.dev
start USB2 Bitxxrm /tmp/ttyUSB2.dev
start USB4 Wsl868 /tmp/ttyUSB4.dev mbus=2044C5147856341201077A2A2000002F2F0000000000000413E80300000000000000
start USB3 XBee /tmp/ttyUSB3.dev
start S1 Rs232 /tmp/ttyS1.dev Tmtc
start S2 Rs232 /tmp/ttyS2.dev Hdlc
