#!/usr/bin/env bash
# Installs what the build, the program and the tests need, builds everything and runs the tests
# under Xvfb with xunit's console runner on Mono.
set -euo pipefail
cd "$(dirname "$0")"

pkgs="mono-runtime mono-devel libmono-system-windows-forms4.0-cil libmono-webbrowser4.0-cil
      libmono-i18n4.0-all libmono-system-xml-linq4.0-cil libgdiplus xvfb xauth openbox fonts-ipafont-gothic locales gcc libc6-dev"
if ! dpkg -s $pkgs >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $pkgs >/dev/null
fi
if ! locale -a | grep -qx ja_JP.utf8; then
    sed -i 's/^# *\(ja_JP.UTF-8 UTF-8\)/\1/' /etc/locale.gen
    locale-gen >/dev/null
fi

dotnet build tests/iSafeView.Tests/iSafeView.Tests.vbproj -c Release -nologo -v q
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
export MONO_IOMAP=all LANG=ja_JP.UTF-8 MONO_BROWSER_ENGINE=webkit FONTCONFIG_FILE="$PWD/fonts.conf" HOME="${TEST_HOME:-$(mktemp -d)}"
mkdir -p "$HOME/Desktop"
# openbox runs as under start.sh; the tests begin once it has started (its --startup command ran).
xvfb-run -a -s "-screen 0 1280x1024x24" bash -c 'ready=$(mktemp -u); openbox --startup "touch $ready" >/dev/null 2>&1 &
    until [ -e "$ready" ]; do sleep 0.1; done; rm "$ready"; exec mono "$@"' openbox \
    "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/iSafeView.Tests/bin/Release/net48/iSafeView.Tests.dll -noshadow -parallel none "$@"
