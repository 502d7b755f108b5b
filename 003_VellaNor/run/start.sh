#!/bin/sh
# Starts the VellaNor service under mono-service with its settings pointed at this machine:
# HKLM\SOFTWARE\WOW6432Node\brisara\Acompanio (Mono's registry) → IPA database 127.0.0.1:3306;
# VellaNor.local.config (read through App.config's appSettings) → work folders under /tmp/vellanor and
# the process-folder and SQL files that 019 writes when it is run from its bin folder.
# Optional argument: the log level (DEBUG, NORMAL, ERROR; default DEBUG).
set -e
here=$(cd "$(dirname "$0")" && pwd)
bin="$here/../src/bin/Debug/net48"
selvolio=$(cd "$here/../.." && pwd)/019_SELVOLIOKonfigurationstool/src/bin/Debug/net48/C:/sellenex/IPA-Suite/selvolio
data=/tmp/vellanor
lock=/tmp/vellanor.lock
mkdir -p /etc/mono/registry/LocalMachine/software/wow6432node/brisara/acompanio "$data"
cp "$here/registry-values.xml" /etc/mono/registry/LocalMachine/software/wow6432node/brisara/acompanio/values.xml
cat > "$bin/VellaNor.local.config" <<CONFIG
<appSettings>
  <add key="ProzessordnerKonfigurationFile" value="$selvolio/SELVOLIO_ProzessordnerKonfiguration.json" />
  <add key="DbConfigurationFile" value="$selvolio/SELVOLIO_SqlKonfiguration.json" />
  <add key="TempBasisOrdner" value="$data/Temp/Mail/" />
  <add key="IPA_RA_StateOrdner" value="$data/state" />
  <add key="IPA_Logdatei_Ordner" value="$data/log" />
  <add key="BudgetWebhookNotifierJson" value="$data/webhooks.json" />
  <add key="BenutzerIniPfad" value="$data/UserConfiguration.ini" />
</appSettings>
CONFIG
# A run that ended in Environment.Exit leaves its lock file behind, and mono-service would then not start
# again: remove the lock unless the process it names is still running.
if [ -f "$lock" ] && ! kill -0 "$(cat "$lock" 2>/dev/null)" 2>/dev/null; then rm -f "$lock"; fi
cd "$bin"
echo "log: $data/log/tasklog.txt"
MONO_IOMAP=all LANG=en_US.ISO-8859-1 exec mono-service --no-daemon -l:"$lock" VellaNor.exe "${1:-DEBUG}"
