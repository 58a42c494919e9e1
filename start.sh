#!/usr/bin/env bash
# Starts the viewer under Xvfb on a card written by the SD card stand-in (stubs/SdCard).
# Arguments go to the card writer (see README). DISPLAY set: uses that display instead of Xvfb.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build src/iSafeView.vbproj -c Release -nologo -v q
dotnet build stubs/SdCard/SdCard.vbproj -c Release -nologo -v q
export SDCARD_ROOT=/dev/shm/isafe-card/
rm -rf "$SDCARD_ROOT"
mono stubs/SdCard/bin/Release/net48/SdCard.exe "$SDCARD_ROOT" "$@"
mkdir -p "$HOME/Desktop"

export MONO_IOMAP=all LANG=ja_JP.UTF-8 MONO_BROWSER_ENGINE=webkit FONTCONFIG_FILE="$PWD/fonts.conf"
if [ -n "${DISPLAY:-}" ]; then
    exec mono src/bin/Release/net48/iSafeView.exe
fi
# openbox gives the window its title bar and close box.
exec xvfb-run -a -s "-screen 0 1280x1024x24" bash -c 'openbox >/dev/null 2>&1 & sleep 1; exec mono src/bin/Release/net48/iSafeView.exe'
