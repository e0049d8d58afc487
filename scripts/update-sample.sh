#!/usr/bin/env bash
# Starts the updater against the stand-in update server, on a package made from a folder you give:
#   bash scripts/update-sample.sh <folder with the new files> [port]
# The folder is packed into package.7z and served from 127.0.0.1:<port> (stubs/UpdateServer); a sample
# application (stubs/SampleApp) in a new work folder is updated with it and started again. With a
# DISPLAY you press 更新 (Update) yourself; without one the script runs under xvfb-run and presses it.
set -eu
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" bash "$0" "$@" --press
fi
src=$(cd "$1" && pwd)
port=18080; [ "${2:-}" != "" ] && [ "$2" != "--press" ] && port=$2
press=no; [ "${*: -1}" = "--press" ] && press=yes
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Security.sln -nologo -v:q > /dev/null
work=$(mktemp -d)
mkdir -p "$work/served" "$work/app"
cp stubs/SampleApp/bin/Debug/net48/SampleApp.exe "$work/app/"
(cd "$src" && 7z a -bd "$work/served/package.7z" . > /dev/null)
# The updater deletes the 7z program it is given after a good extract: give it a copy.
cp "$(command -v 7z)" "$work/7z"
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$work/served" "$port" &
server=$!
trap 'kill $server 2> /dev/null' EXIT
sleep 1
mono 002_AutoUpdate/src/bin/Debug/net48/AutoUpdate.exe "[string 3754]=http://127.0.0.1:$port/package.7z" \
  "[string 3780]=2.0" "[string 3906]=1.0" "[string 3880]=Sample" "[string 3924]=False" \
  "[string 3814]=$work/app/SampleApp.exe" "[string 4006]=$work/7z" "[string 4046]=$(date +%F)" &
updater=$!
if [ $press = yes ]; then
  # xdotool's search does not match CJK names: compare each window's name instead.
  find_window() { for w in $(xdotool search --name . 2> /dev/null); do
    [ "$(xdotool getwindowname "$w" 2> /dev/null)" = "$1" ] && echo "$w" && return; done; }
  for _ in $(seq 60); do [ -n "$(find_window '发现新版本: 2.0')" ] && break; sleep 0.5; done
  xdotool mousemove --window "$(find_window '更新')" 50 13 click 1
fi
wait $updater || true
for _ in $(seq 20); do [ -f "$work/app/started.txt" ] && break; sleep 0.5; done
echo "Application folder $work/app after the update:"
ls -l "$work/app"
echo "started.txt (written each time the application starts):"
cat "$work/app/started.txt" 2> /dev/null || echo "(the application was not started)"
