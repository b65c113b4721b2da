#!/bin/sh
# Stand-in for TXcurl.bat. The real one (Main.37.vb CreaTXcurlbat) posts output.xml with curl to the
# tax agency's (AdE) corrispettivi service, a server these machines lack; this script answers in its
# place and calls no host. TXtelematiche (Button5) starts it with the current directory set to AppPath:
# it reads output.xml there and writes input.xml as the service answers: an IdOperazione for a
# well-formed XML file, Errori with a code for a malformed or missing one. input.xml is written to a
# temporary file and then moved, so the program's poll never reads it partial.
if python3 -c 'import sys, xml.dom.minidom; xml.dom.minidom.parse(sys.argv[1])' output.xml 2>/dev/null; then
  ID=$(date +%y%m%d%H%M%S)$(cksum < output.xml | cut -c1-5)
  RISP="<IdOperazione>$ID</IdOperazione>"
else
  RISP="<Errori><Errore><Codice>200</Codice><Descrizione>File non conforme al formato XML</Descrizione></Errore></Errori>"
fi
printf '<?xml version="1.0" encoding="UTF-8"?>\n<ns3:EsitoOperazione xmlns:ns3="http://ivaservizi.agenziaentrate.gov.it/docs/xsd/corrispettivi/v1.0" versione="1.0">%s</ns3:EsitoOperazione>\n' "$RISP" > input.xml.tmp
mv -f input.xml.tmp input.xml
