#!/usr/bin/env bash
# Runs a command with the stand-ins up, and stops them when it ends:
# - the update server: the folder that update-server.sh lays out, served by Python's http.server on
#   127.0.0.1:8765, and hostAddress in the built program's RenvaLin.exe.config pointed at it;
# - the board: a socat pty pair linked at /dev/ttyUSB0, with ptyshim.so preloaded so that Mono's
#   SerialPort opens it, and the flashing tool stand-in dprg.exe (built here, shipped in the package).
# MONO_IOMAP=all lets Mono take the program's Windows paths ("...\UploaderDW") as they are.
# Usage: stubs/run.sh COMMAND...
set -e
export MONO_IOMAP=all
here=$(cd "$(dirname "$0")" && pwd)
export RENVALIN_SERVER=${RENVALIN_SERVER:-/tmp/renvalin-server}
gcc -shared -fPIC -o "$here/ptyshim.so" "$here/ptyshim.c" -ldl
dotnet build "$here/dprg" -nologo -v q >/dev/null
bash "$here/update-server.sh" "$RENVALIN_SERVER"
sed -i 's#key="hostAddress" value="[^"]*"#key="hostAddress" value="http://127.0.0.1:8765"#' "$here"/../src/bin/Debug/net48/RenvaLin.exe.config
trap 'kill $(jobs -p) 2>/dev/null' EXIT
python3 -m http.server 8765 --bind 127.0.0.1 --directory "$RENVALIN_SERVER" >/dev/null 2>&1 &
socat pty,raw,echo=0,link=/dev/ttyUSB0 pty,raw,echo=0,link=/tmp/renvalin-board &
sleep 1
LD_PRELOAD="$here/ptyshim.so" "$@"
