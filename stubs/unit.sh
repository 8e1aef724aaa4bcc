#!/usr/bin/env bash
# Stand-in for the lift unit on a serial line. Builds the preload library (ttyfix.c) and the
# stand-in unit (LiftUnit.vb), makes a pty pair with socat whose tool end is /dev/ttyUSB0,
# starts the unit on the other end, runs COMMAND with the preload library set, and stops the
# unit after. The command's exit status is the script's.
#
#   stubs/unit.sh [--log FILE.BIN] COMMAND [ARG...]   a unit, with FILE.BIN as its event log
#   stubs/unit.sh --off COMMAND [ARG...]              the port, with the unit switched off
#   stubs/unit.sh --no-unit COMMAND [ARG...]          no port, the preload library still set
#
# While it runs, the unit's console is the FIFO $LIFT_UNIT_DIR/console (default /tmp/lift-unit):
#   echo run > /tmp/lift-unit/console        the operator's switch to RUN (or: setup)
#   echo "load 110" > /tmp/lift-unit/console  hang 110 kg on it
#   echo quit > /tmp/lift-unit/console       stop the unit (the port goes with it)
# and its output, one line per request, is $LIFT_UNIT_DIR/output.
set -euo pipefail

stubs=$(cd "$(dirname "$0")" && pwd)
dir=${LIFT_UNIT_DIR:-/tmp/lift-unit}
port=/dev/ttyUSB0
unit=yes
log=()
while [ $# -gt 0 ]; do
    case $1 in
        --no-unit) unit=; shift ;;
        --off) unit=off; shift ;;
        --log) log=("$(realpath "$2")"); shift 2 ;;
        *) break ;;
    esac
done
[ $# -gt 0 ] || { sed -n '2,/^set/p' "$0" | sed '$d'; exit 2; }

mkdir -p "$stubs/bin"
if [ ! "$stubs/bin/libttyfix.so" -nt "$stubs/ttyfix.c" ]; then
    gcc -shared -fPIC -O2 -Wall -o "$stubs/bin/libttyfix.so" "$stubs/ttyfix.c" -ldl
fi
exe=$stubs/bin/Debug/net48/LiftUnit.exe
if [ ! "$exe" -nt "$stubs/LiftUnit.vb" ] || [ ! "$exe" -nt "$stubs/LiftUnit.vbproj" ]; then
    dotnet build "$stubs/LiftUnit.vbproj" -v q -nologo >&2
fi
export LD_PRELOAD="$stubs/bin/libttyfix.so${LD_PRELOAD:+:$LD_PRELOAD}"

if [ -z "$unit" ]; then
    exec "$@"
fi

[ -L "$port" ] && [ ! -e "$port" ] && rm -f "$port"    # left by a unit that was killed
if [ -e "$port" ]; then
    echo "$port is there already: stop the unit that holds it first" >&2
    exit 1
fi
mkdir -p "$dir"
rm -f "$dir/console" "$dir/unit"
mkfifo "$dir/console"
: > "$dir/output"

pids=()
stop() {
    kill "${pids[@]}" 2>/dev/null || true
    wait 2>/dev/null || true
    rm -f "$dir/console"
}
trap stop EXIT
trap 'exit 143' TERM INT

socat "pty,rawer,link=$port" "pty,rawer,link=$dir/unit" &
pids+=($!)
for _ in $(seq 50); do
    [ -e "$port" ] && [ -e "$dir/unit" ] && break
    sleep 0.1
done
# Holding the tool's end open keeps the pair up while the tool closes and opens its port.
sleep infinity <> "$port" &
pids+=($!)
exec 3<> "$dir/console"
unit_pid=
if [ "$unit" = off ]; then
    echo "ready: the unit is switched off" > "$dir/output"
else
    mono "$exe" "$dir/unit" "${log[@]}" <&3 >> "$dir/output" 2>&1 &
    unit_pid=$!
    pids+=($unit_pid)
fi
for _ in $(seq 100); do
    grep -q ready "$dir/output" && break
    sleep 0.1
done
echo "stand-in unit on $port; console $dir/console, output $dir/output" >&2

"$@" &
command_pid=$!
pids+=($command_pid)
# Ends when the command ends, or when the unit is told to quit.
wait -n "$command_pid" $unit_pid && status=0 || status=$?
if kill -0 "$command_pid" 2>/dev/null; then
    status=0
fi
exit $status
