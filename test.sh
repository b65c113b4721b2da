#!/bin/bash
# Builds the program, the stand-in printer and the tests, then runs the tests under Mono in Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
# Windows's processor key, read by Main's CheckCURL: Mono keeps HKLM in /etc/mono/registry.
K=/etc/mono/registry/LocalMachine/hardware/description/system/centralprocessor/0
[ -f $K/values.xml ] || { mkdir -p $K; echo '<values><value name="Identifier" type="string">Intel64 Family 6</value></values>' > $K/values.xml; }
dotnet build stubs/StampanteRT -v q -nologo
# No sound card here: the sounds go to a null device (stubs/audio), see the README.
export ALSA_CONFIG_PATH="$PWD/stubs/audio/asound.conf"
dotnet build tests -v q -nologo
OUT=tests/bin/Debug/net48
# The runner sits beside the exe, so that My.Application.Info.DirectoryPath (AppPath) is the test folder.
cp -r ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/. $OUT/
cp stubs/TXcurl/TXcurl.bat $OUT/ 2>/dev/null && chmod +x $OUT/TXcurl.bat || true
if [ -z "${DISPLAY:-}" ]; then
  # Xvfb takes a free display and writes its number once it accepts connections (later on a loaded machine).
  rm -f $OUT/display
  Xvfb -displayfd 3 -screen 0 1280x1024x24 3>$OUT/display >/dev/null 2>&1 & XV=$!; trap 'kill $XV' EXIT
  for i in $(seq 300); do [ -s $OUT/display ] && break; sleep 0.1; done
  export DISPLAY=:$(cat $OUT/display)
fi
# A stand-in printer left by an earlier run would hold the tests' port.
pkill -f "StampanteRT.exe --porta ${TEST_PORTA:-9201}" || true
set +e
rm -f $OUT/risultati.xml
MONO_IOMAP=all mono $OUT/xunit.console.exe $OUT/telreRio.Tests.dll -parallel none -noshadow -notrait Processo=figlio -xml $OUT/risultati.xml "$@"
RC=$?
# The program ends the process (End) when Main closes: a run cut short that way exits 0 without results.
[ -f $OUT/risultati.xml ] || { echo "the test run ended before writing its results"; RC=1; }
pkill -f "StampanteRT.exe --porta ${TEST_PORTA:-9201}"
set -e
python3 - "$OUT/risultati.xml" <<'PY' || true
import sys, xml.etree.ElementTree as E
a = E.parse(sys.argv[1]).getroot().find('assembly')
print(f"{int(a.get('passed'))} passed, {int(a.get('failed'))+int(a.get('errors', 0))} failed, {a.get('skipped')} skipped")
PY
exit $RC
