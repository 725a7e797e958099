#!/bin/sh
# ./run.sh test      builds both programs and their tests, and runs all the tests
# ./run.sh reflash   builds ReFlash and starts it with its stand-ins from stubs/
# ./run.sh evravel   builds evraVel and starts it with its stand-in from stubs/
set -e
cd "$(dirname "$0")"
top=$PWD
runner=$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48
trap 'exit 1' INT TERM

# Windows Forms needs an X display: without one the program runs on a virtual one.
display() {
    if [ -n "$DISPLAY" ]; then "$@"; else xvfb-run -a "$@"; fi
}

# The receiver on the serial line: a socat pseudo-terminal pair whose port end is the first free
# /dev/ttyUSBn (so Select Port lists it) and whose other end, RECEIVER_END, is the device's, plus
# the library that lets Mono's SerialPort open a pty (LD_PRELOAD).
receiver() {
    n=0
    while [ -e /dev/ttyUSB$n ] || [ -L /dev/ttyUSB$n ]; do n=$((n + 1)); done
    export RECEIVER_PORT=/dev/ttyUSB$n RECEIVER_END=/tmp/receiver-$$
    socat pty,raw,echo=0,link=$RECEIVER_PORT pty,raw,echo=0,link=$RECEIVER_END &
    trap "kill $!" EXIT
    while [ ! -e $RECEIVER_END ]; do sleep 0.1; done
    gcc -shared -fPIC -o "$1/ptyioctl.so" stubs/ptyioctl.c -ldl
    preload=$top/$1/ptyioctl.so
}

case $1 in
test)
    dotnet build tests/ReFlash.Tests
    out=tests/ReFlash.Tests/bin/Debug/net48
    cp -r $runner/. $out
    cp stubs/ccsbootloader.exe $out
    receiver $out
    (cd $out && display env LD_PRELOAD=$preload mono xunit.console.exe ReFlash.Tests.dll -noshadow -parallel none)
    dotnet build tests/evraVel.Tests
    out=tests/evraVel.Tests/bin/Debug/net48
    cp -r $runner/. $out
    gcc -shared -fPIC -o $out/libftd2xx.so stubs/ftd2xx.c
    cd $out && display mono xunit.console.exe evraVel.Tests.dll -noshadow -parallel none
    ;;
reflash)
    dotnet build src/App.vbproj
    out=src/bin/Debug/net48
    cp stubs/ccsbootloader.exe $out
    receiver $out
    echo "Receiver stand-in: port $RECEIVER_PORT, device end $RECEIVER_END"
    cd $out && display env LD_PRELOAD=$preload mono ReFlash.exe
    ;;
evravel)
    dotnet build src/evraVel/evraVel.csproj
    out=src/evraVel/bin/Debug/net48
    gcc -shared -fPIC -o $out/libftd2xx.so stubs/ftd2xx.c
    echo "FTDI device stand-in: ${FTD2XX_DEVICE:-none (set FTD2XX_DEVICE to a file)}"
    cd $out && display mono evraVel.exe
    ;;
*)
    sed -n '2,4s/^# //p' "$0"
    exit 2
    ;;
esac
