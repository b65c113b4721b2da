#!/bin/bash
# Starts telreRio with the stand-in printer (stubs/StampanteRT).
# usage: bash start.sh [tcp|dcr|udp] [new|old]
#   tcp = CommType 3 (127.0.0.1), dcr = CommType 4 (127.0.0.1), udp = CommType 2 (127.0.0.2); new/old = printer firmware.
#   Without a transport an existing bravoRix.ini beside the exe is kept (the program's own saved settings).
set -euo pipefail
cd "$(dirname "$0")"
T=${1:-}; FW=${2:-new}
K=/etc/mono/registry/LocalMachine/hardware/description/system/centralprocessor/0
[ -f $K/values.xml ] || { mkdir -p $K; echo '<values><value name="Identifier" type="string">Intel64 Family 6</value></values>' > $K/values.xml; }
[ -f src/bin/Debug/net48/telreRio.exe ] || dotnet build src -v q -nologo
[ -f stubs/StampanteRT/bin/Debug/net48/StampanteRT.exe ] || dotnet build stubs/StampanteRT -v q -nologo
APP=$(pwd)/src/bin/Debug/net48
if [ -n "$T" ] || [ ! -f $APP/bravoRix.ini ]; then
  case "${T:-tcp}" in tcp) C=3; IP=127.0.0.1;; dcr) C=4; IP=127.0.0.1;; udp) C=2; IP=127.0.0.2;; *) echo "tcp|dcr|udp"; exit 2;; esac
  sed -e "s#@APP@#$APP#g" -e "s#@COMM@#$C#" -e "s#@IP@#$IP#" -e "s#@PORTA@#9101#" stubs/bravoRix.ini > $APP/bravoRix.ini
fi
mkdir -p $APP/Cartella_Stampa $APP/Cartella_LOG
[ -s /proc/asound/cards ] && ! grep -q "no soundcards" /proc/asound/cards || export ALSA_CONFIG_PATH="$(pwd)/stubs/audio/asound.conf"
cp stubs/TXcurl/TXcurl.bat $APP/ && chmod +x $APP/TXcurl.bat
PORTA=$(grep -a '^IPPort=' $APP/bravoRix.ini | tr -dc 0-9)
mono stubs/StampanteRT/bin/Debug/net48/StampanteRT.exe --porta "${PORTA:-9101}" --fw "$FW" & ST=$!
trap 'kill $ST 2>/dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then Xvfb :98 -screen 0 1280x1024x24 >/dev/null 2>&1 & XV=$!; trap 'kill $ST $XV 2>/dev/null' EXIT; export DISPLAY=:98; sleep 1; fi
sleep 1
MONO_IOMAP=all mono $APP/telreRio.exe
