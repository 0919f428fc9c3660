#!/bin/bash
# Starts jalveTo on the phone's screen. With no DISPLAY set it first starts one: Xvfb :5 at
# 480x640 with matchbox-window-manager, which makes every form full-screen as the phone does.
cd "$(dirname "$0")"
EXE=src/bin/Debug/net48/jalveTo.exe
[ -f "$EXE" ] || dotnet build src/jalveTo.vbproj -v q || exit 1
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:5
  Xvfb :5 -screen 0 480x640x24 >/dev/null 2>&1 &
  sleep 1
  matchbox-window-manager -use_titlebar no >/dev/null 2>&1 &
  echo "Phone screen: DISPLAY=:5"
fi
export MONO_IOMAP=all PATH="$PWD/stubs/bin:$PATH" PHONE_CONTACTS="${PHONE_CONTACTS:-$PWD/stubs/contacts.txt}"
exec mono "$EXE"
