#!/bin/sh
# Starts the IPA-Server service under mono-service with its settings pointed at this machine:
# HKLM\SOFTWARE\OBVIZO\IPA (Mono's registry) → MariaDB 127.0.0.1:3306, Config.ini → local folders.
# AppPath is the program folder followed by a hidden string (empty here), so Config.ini is read
# from "<bin folder>Config.ini", i.e. net48Config.ini beside the net48 folder.
set -e
here=$(cd "$(dirname "$0")" && pwd)
bin="$here/../src/bin/Debug/net48"
mkdir -p /etc/mono/registry/LocalMachine/software/obvizo/ipa /tmp/ipa017/in
cp "$here/ipa-registry-values.xml" /etc/mono/registry/LocalMachine/software/obvizo/ipa/values.xml
cp "$here/Config.ini" "${bin}Config.ini"
# A run that ended in Environment.Exit (the licence gate) leaves its lock file behind, and mono-service would then
# not start again: remove the lock unless the process it names is still running.
lock=/tmp/ipa017.lock
if [ -f "$lock" ] && ! kill -0 "$(cat "$lock" 2>/dev/null)" 2>/dev/null; then rm -f "$lock"; fi
cd "$bin"
MONO_IOMAP=all LANG=en_US.ISO-8859-1 exec mono-service --no-daemon -l:"$lock" IPA-Server.exe "${1:-debug}"
