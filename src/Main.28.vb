' Carries out a SAVEDOC command: it parses the command text, asks the printer for stored data and
' writes the result to the file named before the first pipe. Text containing "CORRISPETTIVI:"
' saves a closure's XML, plus a reply XML when one is found. Text containing "SAVEDOC:DEMA:"
' rebuilds a PDF from Base64 chunks, and any other command saves documents picked by number, date
' or closure as text lines. Each request goes through the send helper picked by CommType, and the
' reply is then read from RitornaCom: a two-character status, then payload from index 9. Errors
' set ErCodice and jump to that path's label, which logs only when OrCompattoVerboso is above
' zero.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Convert
Imports System.Net.Sockets
Imports System.Text
Imports System.Drawing.Printing
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' BufCmd is the whole command text, and its content picks one of three paths, each ending in
    ''' its own Exit Sub, so a command is never handled twice. In every path the file path is the
    ''' text before the first pipe and its folder must already exist. Nothing is returned; success
    ''' or failure only shows in the log written through ScriviLog.
    ''' </summary>
    Private Sub SalvaDocu(ByVal BufCmd As String)
        ' Digits of the requested count in the "US<n>:" form, before they are checked and
        ' converted.
        Dim StrNum As String = ""
        ' Reused: first the count of receipts asked for in the "US<n>:" form (1 to 10), later in
        ' the single-document branches a flag, 1 for lookup by date and 2 for lookup by closure,
        ' that only chooses the success log message.
        Dim Contato As Integer = 0
        Dim BufElab As String = ""
        Dim Pos As Integer = 0
        ' Error code read by the label handlers. Each path numbers its codes on its own, so the
        ' same value logs different messages in the XML, PDF and text handlers.
        Dim ErCodice As Integer = 0
        Dim Indice As Integer = 0
        Dim StrFattura As String = ""
        ' Invoice number; the FATTURA branch parses it with ToInt64, while the UF branch fills it
        ' through ToInt32.
        Dim Documento As Long = 0
        Dim StrScontrino As String = ""
        Dim Scontrino As Integer = 0
        Dim StrNotaCredito As String = ""
        Dim NotaCredito As Integer = 0
        Dim StrChiusura As String = ""
        Dim Chiusura As Integer = 0
        Dim StrDataI As String = ""
        Dim Valore As String = ""
        ' Two-character status taken from the start of the last reply; the error handlers also
        ' print it or compare it with known printer states.
        Dim ContTrame As String = ""
        Dim comandoLoop As String = ""
        Dim ScontFina As Integer = 0
        Dim ScontIniz As Integer = 0
        Dim BufCom As String = ""
        Dim DataIniz As String = ""
        Dim StrDataF As String = ""
        Dim DataFina As String = ""
        ' Start and end dates as YYMMDD numbers, built only to check that a date range does not
        ' run backwards.
        Dim DataIni As Long = 0
        Dim DataFin As Long = 0
        Dim PathName As String = ""
        Dim FileName As String = ""
        Dim BufCmd2 As String = ""
        ' Keeps each polling loop going until an end status, or in the PDF path until the byte
        ' total is reached.
        Dim Cicla As Boolean = False
        Dim BufferTmp As String = ""
        Dim DatoRicevuto As String = ""

        ' The test is on the uppercased text and anywhere in it, so this path wins even when the
        ' command also contains "SAVEDOC:DEMA:".
        If BufCmd.ToUpper.Contains("CORRISPETTIVI:") Then
            '*************
            ' NUOVA GESTIONE CORRISPETTIVI MEMORIA FISCALE
            '*************
            'Esempio: {SAVEDOC:c:\Archivio\Corrispettivi.XML|CORRISPETTIVI:CHIUSURA 10:}
            Dim nomefisso As String = ""
            ' Names of the two files written by this path; both are built from the requested
            ' file's name without extension and saved in its folder, while the requested name
            ' itself is never used as written.
            Dim NomeXMLTrasm As String = ""
            Dim NomeXMLEsito As String = ""
            Dim NumMFCorr As Integer = 0
            ' Holds CInt of a Boolean send result, so True becomes -1 and False becomes 0; only
            ' zero is treated as failure below.
            Dim RichXMLInviata As Integer = 0
            ' Third "/" field of the closure reply: "0", "1" or "2" pick the output file names
            ' below.
            Dim TrasmessoXML As String = ""

            ' Serial links (CommType 1) are refused with code 2; the request and read calls below
            ' only have branches for 2, 3 and 4.
            If CommType = 1 Then
                ErCodice = 2                        'Funzione disponibile solo per UDP o TCPIP
                GoTo ErroreFisDoc
            End If

            Try
                BufCom = BufCmd
                ' Drops the first 8 characters, the length of "SAVEDOC:", so the file path starts
                ' at index 0 of BufCmd2.
                BufCmd2 = BufCom.Substring(8)
                '************************************************************************************************
                ' Path e nome file delimitati da pipe
                '************************************************************************************************
                Pos = BufCmd2.IndexOf("|")
                ' Without a pipe there is no way to tell the file path from the rest of the
                ' command, so code 9 is raised.
                If Pos = -1 Then
                    ErCodice = 9
                    GoTo ErroreFisDoc
                End If
                FileName = BufCmd2.Substring(0, Pos)
                ' For a bare file name with no folder, GetDirectoryName gives an empty string and
                ' Directory.Exists returns False for it, so such a command also ends with code 14.
                PathName = System.IO.Path.GetDirectoryName(FileName)
                If Directory.Exists(PathName) = False Then
                    ErCodice = 14                       'Path di salvataggio del file XML non esistente
                    GoTo ErroreFisDoc
                End If
                ' For a requested "Corrispettivi.XML" this gives "Corrispettivi", and the saved
                ' file becomes for example "Corrispettivi_Trasmissione_OK.XML".
                nomefisso = System.IO.Path.GetFileNameWithoutExtension(FileName)
                BufCmd2 = BufCmd2.Substring(Pos + 1)
                ' 22 is the length of "CORRISPETTIVI:CHIUSURA"; the compare ignores case. A
                ' remainder shorter than 22 characters makes Substring throw, which the Catch
                ' below turns into code 1.
                If BufCmd2.Substring(0, 22).ToUpper <> "CORRISPETTIVI:CHIUSURA" Then
                    ErCodice = 1                        'Struttura comando errata
                    GoTo ErroreFisDoc
                End If
                '************************************************************************************************
                ' Controllo l'azzeramento da scaricare es: 10
                '************************************************************************************************
                BufCmd2 = BufCmd2.Substring(22)
                ' Skips the 22 matched characters; the closure number must then end with a colon,
                ' for example " 10:".
                Pos = BufCmd2.IndexOf(":")
                If Pos = -1 Then
                    ErCodice = 1                        'Struttura comando errata
                    GoTo ErroreFisDoc
                End If
                ' Spaces around the number are trimmed, so " 10" becomes "10"; an empty result
                ' gives code 5.
                BufCmd2 = BufCmd2.Substring(0, Pos).Trim
                If BufCmd2.Length = 0 Then
                    ErCodice = 5                        'Numero Chiusura errato
                    GoTo ErroreFisDoc
                End If
                ' Only the characters 0 to 9 pass, so a sign, a decimal point or inner spaces give
                ' code 5 instead of reaching the conversion.
                Dim CToTest As String = "0123456789"
                Dim MustExit As Boolean = False
                For Indice = 0 To BufCmd2.Length - 1
                    Pos = CToTest.IndexOf(BufCmd2.Substring(Indice, 1))
                    If Pos = -1 Then
                        MustExit = True
                        Exit For
                    End If
                Next
                If MustExit = True Then
                    ErCodice = 5                        'Numero Chiusura errato
                    GoTo ErroreFisDoc
                End If
                ' A digits-only string too long for Int32 makes ToInt32 throw OverflowException,
                ' which ends in the Catch with code 1 rather than 5.
                NumMFCorr = System.Convert.ToInt32(BufCmd2)
                If NumMFCorr = 0 Then
                    ErCodice = 5                        'Numero Chiusura errato
                    GoTo ErroreFisDoc
                End If
                '************************************************************************************************
                ' Scarico dati dalla RT
                '************************************************************************************************
                comandoLoop = "z/" + NumMFCorr.ToString.Trim + "//3/"
                ' For closure 10 the request is "z/10//3/". A CommType outside 2 to 4 matches no
                ' branch, so RichXMLInviata stays 0 and the request ends with code 10.
                If CommType = 2 Then
                    RichXMLInviata = CInt(InviaUnoUDP(comandoLoop))
                ElseIf CommType = 3 Then
                    RichXMLInviata = CInt(InviaUnoTCP(comandoLoop))
                ElseIf CommType = 4 Then
                    RichXMLInviata = CInt(InviaUnoTCP_DCR(comandoLoop))
                End If
                If RichXMLInviata = 0 Then
                    ErCodice = 10                        'Errore invio comando z/
                    GoTo ErroreFisDoc
                End If
                ' Status "00" is the only accepted one; a reply shorter than two characters makes
                ' Substring throw and ends with code 1.
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 10                        'Errore invio comando z/
                    GoTo ErroreFisDoc
                End If
                Dim tstrSourceDelTTT As String = ""
                ' Payload after the 9-character header is split on "/": field 0 must echo the
                ' requested closure number (code 11 otherwise) and field 2 gives the transmission
                ' state. Too few fields make the index throw and end with code 1.
                Valore = RitornaCom.Substring(9)
                Dim ArrLavoro() As String = Valore.Split("/"c)
                tstrSourceDelTTT = ArrLavoro(0)
                If System.Convert.ToInt32(tstrSourceDelTTT) <> NumMFCorr Then
                    ErCodice = 11                        'Azzeramento non trovato
                    GoTo ErroreFisDoc
                End If
                TrasmessoXML = ArrLavoro(2).Trim
                ' State "0" names both the data file and the reply file; "1" and "2" name only the
                ' data file; any other value leaves NomeXMLTrasm empty.
                If TrasmessoXML = "0" Then
                    '**********************
                    ' Trasmesso
                    '**********************
                    NomeXMLTrasm = nomefisso + "_Trasmissione_OK.XML"
                    NomeXMLEsito = nomefisso + "_Esito.XML"
                ElseIf TrasmessoXML = "1" Then
                    '**********************
                    ' Non trasmesso
                    '**********************
                    NomeXMLTrasm = nomefisso + "_Non_Trasmesso.XML"
                ElseIf TrasmessoXML = "2" Then
                    '**********************
                    ' Esportato
                    '**********************
                    NomeXMLTrasm = nomefisso + "_Esportato.XML"
                End If
                '************************
                ' Leggo XML dalla stampante RT
                '************************
                BufferCompleto = False
                ' The shared buffers are cleared before the read, so content left by an earlier
                ' read cannot pass for this one; the checks below read BufferCompleto and
                ' BufferXML as the read call leaves them.
                RXbufferUDP = ""
                BufferXML = ""
                RichXMLInviata = 0
                If CommType = 2 Then
                    ' The closure number appears twice in the request, for closure 10
                    ' "1/98/3/10/10/0/". As above, only a zero result counts as failure.
                    RichXMLInviata = CInt(InviaLeggiXMLUDP("1/98/3/" + NumMFCorr.ToString.Trim + "/" + NumMFCorr.ToString.Trim + "/0/"))
                ElseIf CommType = 3 Then
                    RichXMLInviata = CInt(InviaLeggiXMLTCP("1/98/3/" + NumMFCorr.ToString.Trim + "/" + NumMFCorr.ToString.Trim + "/0/"))
                ElseIf CommType = 4 Then
                    RichXMLInviata = CInt(InviaLeggiXMLTCP_DCR("1/98/3/" + NumMFCorr.ToString.Trim + "/" + NumMFCorr.ToString.Trim + "/0/"))
                End If
                If RichXMLInviata = 0 Then
                    ErCodice = 3                        'Richiesta Comando Lettura Dati XML non Riuscito
                    GoTo ErroreFisDoc
                End If
                ' A read that returned success but did not mark the buffer complete is still
                ' rejected, with code 4.
                If BufferCompleto = False Then
                    ErCodice = 4                        'Lettura Dati XML dalla stampante non completata
                    GoTo ErroreFisDoc
                End If
                ' Both an empty buffer and a buffer holding only "<<ENDE>>" mean no closure data,
                ' giving code 6.
                If BufferXML = "<<ENDE>>" Or BufferXML.Length = 0 Then
                    ErCodice = 6                        'Nessun dato da ricevere per file XML
                    GoTo ErroreFisDoc
                End If
                ' A copy is trimmed for the data file, while BufferXML stays whole so the reply
                ' section after the data can still be searched below.
                Dim BufferFileXML As String = BufferXML
                ' The buffer can also carry the tax office's reply after the data. The saved file
                ' therefore stops right after "</p:DatiCorrispettivi>", and 22 is that tag's
                ' length, so the tag itself is kept. Without that tag there is no data to save.
                Pos = BufferFileXML.IndexOf("</p:DatiCorrispettivi>")
                If Pos < 0 Then ErCodice = 6 : GoTo ErroreFisDoc
                BufferFileXML = BufferFileXML.Substring(0, Pos + 22)
                ' For a Modello containing "AURA" only the full utf-8 declaration is searched;
                ' other models match any XML declaration. With Pos above 0 the text before the
                ' declaration is dropped; at 0 or -1 the buffer is kept as it is.
                If Modello.ToUpper.Contains("AURA") Then
                    Pos = BufferFileXML.IndexOf("<?xml version=""1.0"" encoding=""utf-8""?>")   'Aura
                Else
                    Pos = BufferFileXML.IndexOf("<?xml version=")
                End If
                If Pos > 0 Then
                    BufferFileXML = BufferFileXML.Substring(Pos)
                End If
                Try
                    ' The old file is removed first; the writer below opens with append False, so
                    ' the new content replaces it either way. WriteLine adds a line end after the
                    ' XML.
                    If File.Exists(PathName + "\" + NomeXMLTrasm) = True Then
                        File.Delete(PathName + "\" + NomeXMLTrasm)
                    End If
                    Using sw As StreamWriter = New StreamWriter(PathName + "\" + NomeXMLTrasm, False)
                        sw.WriteLine(BufferFileXML)
                        sw.Close()
                    End Using
                Catch IOex As Exception
                    ErCodice = 7                        'Errore salvataggio file XML su disco
                    GoTo ErroreFisDoc
                End Try
                ' Only a transmitted closure ("0") has a reply file name, so only then is the
                ' reply searched; it is searched in the full BufferXML, not in the trimmed copy.
                If TrasmessoXML = "0" Then
                    '********************************************************
                    ' Ricerca l'esito della trasmissione nel buffer ricevuto
                    '********************************************************
                    Dim BufferLavoro As String = BufferXML
                    ' For closure 10 the marker is "<<0010_RESP.XML>>", 17 characters long;
                    ' PadLeft adds zeros up to four digits but never shortens a longer number.
                    Dim StrCercata As String = "<<" + NumMFCorr.ToString.Trim.PadLeft(4, "0"c) + "_RESP.XML>>"
                    Pos = BufferLavoro.IndexOf(StrCercata)
                    ' When the marker is missing no reply file is written and no log line is made,
                    ' and the path still leaves through Exit Sub without an error message.
                    If Pos > -1 Then
                        ' Skips 19 characters from the marker's start: the 17 of a four-digit
                        ' marker plus two more.
                        BufferLavoro = BufferLavoro.Substring(Pos + 19)
                        ' The reply is cut after its closing tag, 22 being the length of
                        ' "</ns3:EsitoOperazione>", so the tag is kept in the saved file.
                        Pos = BufferLavoro.IndexOf("</ns3:EsitoOperazione>")
                        BufferLavoro = BufferLavoro.Substring(0, Pos + 22)
                        If File.Exists(PathName + "\" + NomeXMLEsito) = True Then
                            File.Delete(PathName + "\" + NomeXMLEsito)
                        End If
                        Using sw As StreamWriter = New StreamWriter(PathName + "\" + NomeXMLEsito, False)
                            sw.WriteLine(BufferLavoro)
                            sw.Close()
                        End Using
                        ' Success is logged only after both files are written; the data-only case
                        ' logs in the Else branch below.
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio file XML corrispettivi e file XML esito eseguito con successo per comando " + BufCom, "", 2)
                        End If
                    End If
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Salvataggio file XML corrispettivi eseguito con successo per comando " + BufCom, "", 2)
                    End If
                End If
            Catch EccErrore As Exception
                ' Any exception raised in this block, from parsing, from missing reply fields or
                ' from writing the reply file, is reported as code 1.
                ErCodice = 1                        'Struttura comando errata
                GoTo ErroreFisDoc
            End Try
            ' Leaves before the label so that the error handler only runs when reached by GoTo.
            Exit Sub

            '*************************
ErroreFisDoc:
            ' Each code logs its own line only when OrCompattoVerboso is above zero, and the
            ' closing "NON ESEGUITA" line follows in every case. Codes 8, 12 and 13 are not set on
            ' this path, so they would log only that closing line.
            If ErCodice = 1 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura Errata Comando per corrispettivi - comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 2 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Funzione SAVEDOC per corrispettivi disponibile solo per connessione UDP o TCPIP", "", 0)
                End If
            ElseIf ErCodice = 3 Then
                Dim MessErr As String = "     Richiesta dati XML a stampante RT non riuscita per comando " + BufCom
                ' RispostaLeggiXML is compared with "1A" and the printer state constants to name
                ' busy, paper-end, open-cover and display states; any other non-empty value is
                ' passed to DammiPostaction, and the message is built from MsgCodice and
                ' MsgDescrizione as they stand after that call.
                If RispostaLeggiXML = "1A" Then
                    MessErr = "     Richiesta dei file XML a stampante RT non riuscita per comando " + BufCom + "! Stampante BUSY"
                ElseIf RispostaLeggiXML = cPaperEnd Then
                    MessErr = "     Richiesta dei file XML a stampante RT non riuscita per comando " + BufCom + "! Stampante in FINE CARTA"
                ElseIf RispostaLeggiXML = cSpoOpen Then
                    MessErr = "     Richiesta dei file XML a stampante RT non riuscita per comando " + BufCom + "! Stampante in SPORTELLO APERTO"
                ElseIf RispostaLeggiXML = cDispNok Then
                    MessErr = "     Richiesta dei file XML a stampante RT non riuscita per comando " + BufCom + "! Stampante in DISPLAY DISCONNESSO"
                ElseIf RispostaLeggiXML.Length > 0 Then
                    Try
                        DammiPostaction(RispostaLeggiXML)
                        MessErr = "     Richiesta del file XML a stampante RT non riuscita per comando " + BufCom + "! Errore: " + MsgCodice + " - " + MsgDescrizione
                    Catch errr As Exception
                        ' If decoding the reply throws, the generic message set above is used
                        ' again.
                        MessErr = "     Richiesta dati XML a stampante RT non riuscita per comando " + BufCom
                    End Try
                End If
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, MessErr, "", 0)
                End If
            ElseIf ErCodice = 4 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Ricezione non completa del file XML richiesto alla stampante per comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 5 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Numero Chiusura Giornaliera errato in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 6 Then
                If OrCompattoVerboso > 0 Then
                    ' NumMFCorr is already parsed when code 6 is raised, so the closure number in
                    ' this message is the requested one.
                    ScriviLog(1, "     Nessun dato XML ricevuto dalla RT per l'azzeramento " + NumMFCorr.ToString.Trim + " - comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 7 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Errore nel salvataggio del file XML " + NomeXMLTrasm + " nella cartella " + PathName + " - comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 9 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura errata - Path e Nome File non delimitati da pipe in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 10 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Errore nell'invio Comando z/ per Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 11 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Errore in invio comando z/ per l'azzeramento " + NumMFCorr.ToString.Trim + " - Azzeramento NON TROVATO! - comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 14 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Path di salvataggio del file XML non esistente per il Comando " + BufCom, "", 0)
                End If
            End If
            '************
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "Funzione SAVEDOC NON ESEGUITA!", "", 2)
            End If
            ' Ends the XML path here so it never falls through to the PDF or text paths below.
            Exit Sub

        End If

        ' Case-insensitive and anywhere in the text, but the parsing below skips exactly the 13
        ' characters of "SAVEDOC:DEMA:", so the marker must open the command.
        If BufCmd.ToUpper.Contains("SAVEDOC:DEMA:") Then

            '*************
            ' SCONTRINO DEMATERIALIZZATO - Ritorno PDF
            '*************

            If ModelloNewFW = False Then
                ' Without ModelloNewFW set the request is refused before any parsing or printer
                ' traffic, with only the closing log line.
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "Funzione SAVEDOC NON ESEGUITA! Funzione disponibile solo su RT serie 2 G100", "", 2)
                End If
                Exit Sub
            End If

            'Esempio: {SAVEDOC:DEMA:c:\Archivio\Scontrino.pdf|150|10|}
            Dim StrAzzeramento As String = ""
            ' The closure and receipt numbers are read from the two fields after the file path,
            ' each ending with a pipe, as in "|150|10|".
            Dim StrScontrinoDemat As String = ""
            Dim NAzzeramento As Integer = 0
            Dim NScontrinoDematerializzato As Integer = 0

            ' Every exception inside this block ends in the Catch below with code 1.
            Try

                BufCom = BufCmd
                ' Drops the 13 characters of "SAVEDOC:DEMA:", leaving the PDF path at index 0.
                BufCmd2 = BufCom.Substring(13)
                '*************************************************
                ' Path e nome file pdf passati via comando
                '*************************************************
                Pos = BufCmd2.IndexOf("|")
                If Pos = -1 Then
                    ErCodice = 9                         'Path e nome file non delimitati da pipe
                    GoTo ErroreSavedoc_dema
                End If
                ' Unlike the XML path, the PDF is written to FileName exactly as given.
                FileName = BufCmd2.Substring(0, Pos)
                PathName = System.IO.Path.GetDirectoryName(FileName)
                If Directory.Exists(PathName) = False Then
                    ErCodice = 14                        'Path di salvataggio del file pdf non esistente
                    GoTo ErroreSavedoc_dema
                End If

                '******************************************************
                ' Chiusura Fiscale da Interrogare
                '******************************************************
                BufCmd2 = BufCmd2.Substring(Pos + 1)
                ' A missing pipe after the closure number gives code 4, an empty or zero number
                ' gives code 6.
                Pos = BufCmd2.IndexOf("|")
                If Pos = -1 Then
                    ErCodice = 4                        'Numero Azzeramento non delimitato da pipe
                    GoTo ErroreSavedoc_dema
                End If
                StrAzzeramento = BufCmd2.Substring(0, Pos).Trim
                If StrAzzeramento = "" Then
                    ErCodice = 6                        'Numero Azzeramento Fiscale non indicato
                    GoTo ErroreSavedoc_dema
                End If
                ' There is no digit check here: text that is not a number makes ToInt32 throw and
                ' ends with code 1, while a signed value such as "-3" is accepted as it is.
                NAzzeramento = System.Convert.ToInt32(StrAzzeramento)
                If NAzzeramento = 0 Then
                    ErCodice = 6                        'Numero Azzeramento Fiscale non valido
                    GoTo ErroreSavedoc_dema
                End If

                '************************************
                ' Legge numero scontrino dematerializzato
                '************************************
                BufCmd2 = BufCmd2.Substring(Pos + 1)
                ' The receipt field follows the same rules with its own codes: 5 for a missing
                ' pipe, 7 for an empty or zero value.
                Pos = BufCmd2.IndexOf("|")
                If Pos = -1 Then
                    ErCodice = 5                        'Numero Scontrino dematerializzato non delimitato da pipe
                    GoTo ErroreSavedoc_dema
                End If
                StrScontrinoDemat = BufCmd2.Substring(0, Pos).Trim
                If StrScontrinoDemat = "" Then
                    ErCodice = 7                        'Numero Scontrino dematerializzato non indicato
                    GoTo ErroreSavedoc_dema
                End If
                NScontrinoDematerializzato = System.Convert.ToInt32(StrScontrinoDemat)
                If NScontrinoDematerializzato = 0 Then
                    ErCodice = 7
                    GoTo ErroreSavedoc_dema
                End If

                '*********************************************
                ' Pronti per scrittura dello scontrino dematerializzato
                ' in PDF
                '*********************************************
                comandoLoop = ",/100/" + NAzzeramento.ToString.Trim + "/" + NScontrinoDematerializzato.ToString.Trim + "//"
                ' For closure 150 and receipt 10 the request sent is ",/150/10//".
                Dim ResultRich As Boolean = False
                Try
                    ' This path has branches for CommType 1, 3 and 4; with 2 ResultRich stays
                    ' False and the request ends with code 3.
                    If CommType = 1 Then
                        ResultRich = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 3 Then
                        ResultRich = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        ResultRich = InviaUnoTCP_DCR(comandoLoop)
                    End If
                Catch ecc As Exception
                    ResultRich = False
                End Try
                If ResultRich = False Then
                    ErCodice = 3                        'Invio del Comando Non Riuscito
                    GoTo ErroreSavedoc_dema
                End If
                ' The reply is kept in BufferX because later sends overwrite RitornaCom; a reply
                ' shorter than 9 characters has no room for the header and gives code 3.
                Dim BufferX As String = RitornaCom
                If BufferX.Length < 9 Then
                    ErCodice = 3                        'Invio del Comando Non Riuscito
                    GoTo ErroreSavedoc_dema
                End If
                ContTrame = BufferX.Substring(0, 2)
                If ContTrame <> "00" Then
                    ' Status "51" is reported as code 10, which the handler logs as data not found
                    ' on the SD card; any other non-"00" status gives code 3.
                    If ContTrame = "51" Then
                        ErCodice = 10   'file non trovato su SD
                    Else
                        ErCodice = 3    'Invio del Comando Non Riuscito
                    End If
                    GoTo ErroreSavedoc_dema
                End If

                '*******************************************************************
                '
                ' OK, OK, OK, adesso lavoro per davvero...
                '
                '*******************************************************************

                Dim StrTotale As String = ""
                ' BytesRicevuti counts decoded bytes received so far and TotaleBytes is the total
                ' announced by the printer; the loop below ends when the first reaches the second.
                Dim BytesRicevuti As Long = 0
                Dim TotaleBytes As Long = 0
                ' The first "/" field after the header is the announced size; a reply with no "/"
                ' gives code 10, and an empty field counts as 0.
                BufferX = BufferX.Substring(9)
                Pos = BufferX.IndexOf("/")
                If Pos > -1 Then
                    StrTotale = BufferX.Substring(0, Pos).Trim
                    BufferX = BufferX.Substring(Pos + 1)
                Else
                    ErCodice = 10
                    GoTo ErroreSavedoc_dema
                End If
                If StrTotale.Length = 0 Then
                    StrTotale = "0"
                End If
                ' The total is compared with decoded bytes, not with Base64 characters, so it must
                ' be the size of the final PDF.
                TotaleBytes = System.Convert.ToInt64(StrTotale)

                PDFbuffer = ""
                Dim ALzDematStr As String = ""
                comandoLoop = "*/"
                Cicla = True
                ' Starts as Nothing and receives the first decoded chunk as it is; later chunks
                ' are appended in the order received.
                Dim ByteArray As Byte() = Nothing
                Dim FirstPass As Boolean = True
                ' One, two and three "=", appended to each Base64 chunk to bring its length to a
                ' multiple of 4.
                Dim bytes1 As String = "="
                ' Padding strings added to a chunk whose Base64 length is not a multiple of 4,
                ' chosen by the remainder in the Select below.
                Dim bytes2 As String = "=="
                Dim bytes3 As String = "==="
                Dim DimPDFb64 As Long = 0

                ' Leggo dalla stampante

                Do While Cicla = True

                    If BytesRicevuti >= TotaleBytes Then

                        Cicla = False

                    Else

                        Try
                            If CommType = 1 Then
                                ResultRich = InviaUnoRS232(comandoLoop)
                            ElseIf CommType = 3 Then
                                ResultRich = InviaUnoTCP(comandoLoop)
                            ElseIf CommType = 4 Then
                                ResultRich = InviaUnoTCP_DCR(comandoLoop)
                            End If
                        Catch ecc As Exception
                            ResultRich = False
                        End Try

                        If ResultRich = False Then
                            ErCodice = 3
                            GoTo ErroreSavedoc_dema
                        End If

                        ' Any status other than "00" during the transfer ends it with code 3; this
                        ' loop has no end status and stops only by the byte count.
                        ContTrame = RitornaCom.Substring(0, 2)
                        If ContTrame = "00" Then
                            ' The chunk is the text after the header up to the first "/", or to
                            ' the end of the reply when there is none.
                            ALzDematStr = RitornaCom.Substring(9)
                            Pos = ALzDematStr.IndexOf("/")
                            If Pos > -1 Then
                                ALzDematStr = ALzDematStr.Substring(0, Pos)
                            End If
                            ' Maps the URL-safe Base64 characters "-" and "_" to "+" and "/", so
                            ' FromBase64String accepts the chunk.
                            ALzDematStr = ALzDematStr.Replace("-", "+")
                            ALzDematStr = ALzDematStr.Replace("_", "/")

                            ' The padding choice below uses the length after the character swap,
                            ' which the swap does not change.
                            DimPDFb64 = ALzDematStr.Length

                            ' Il resto della divisione per 4
                            ' dice quali byte aggiungere al buffer
                            Select Case CInt(DimPDFb64 Mod 4)
                                ' Example: a 10-character chunk leaves remainder 2, gets "==",
                                ' becomes 12 characters and decodes to 7 bytes; remainder 0 needs
                                ' no padding.
                                Case 0
                                    ' così com'è.
                                Case 1
                                    ALzDematStr = ALzDematStr & bytes3
                                Case 2
                                    ALzDematStr = ALzDematStr & bytes2
                                Case 3
                                    ALzDematStr = ALzDematStr & bytes1
                            End Select

                            ' arrayOf binary data file....
                            Dim arrayOfData As Byte() = System.Convert.FromBase64String(ALzDematStr)
                            ' Se è il primo, lo assegno e basta..
                            If FirstPass Then
                                ' FirstPass makes the first chunk set ByteArray instead of being
                                ' appended to Nothing. A chunk that is not valid Base64 makes
                                ' FromBase64String throw and ends with code 1.
                                FirstPass = False
                                ByteArray = arrayOfData
                            Else
                                ' viceversa, lo concateno
                                ByteArray = ByteArray.Concat(arrayOfData).ToArray()
                            End If

                            ' Adds the decoded length, for example 7 for the 12-character chunk
                            ' above, to the count the loop compares with TotaleBytes.
                            BytesRicevuti = BytesRicevuti + arrayOfData.Length

                        Else
                            ErCodice = 3
                            GoTo ErroreSavedoc_dema
                        End If
                    End If
                Loop
                ' WriteAllBytes creates the file or replaces an existing one; any failure here is
                ' reported as code 3.
                Try
                    File.WriteAllBytes(FileName, ByteArray)
                    ErCodice = 0
                Catch ex As Exception
                    ErCodice = 3
                End Try
                If ErCodice > 0 Then
                    GoTo ErroreSavedoc_dema
                End If

            Catch EccErrore As Exception
                ' Any other exception in the PDF path, for example a non-numeric field or a short
                ' reply, is reported as code 1.
                ErCodice = 1                        'Struttura comando errata
                GoTo ErroreSavedoc_dema
            End Try

            ' The only success message of the PDF path; it is reached only after the file has been
            ' written.
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     SAVEDOC eseguita con successo - comando " + BufCom, "", 0)
            End If
            Exit Sub

            '*************************
ErroreSavedoc_dema:
            ' Same layout as the XML handler: one line per code when OrCompattoVerboso is above
            ' zero, then the closing "NON ESEGUITA" line.
            If ErCodice = 1 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura Errata per lettura PDF scontrino dematerializzato - comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 3 Then
                Dim MessErr As String = "     Richiesta file PDF a stampante RT non riuscita per comando " + BufCom
                ' Here the last reply status in ContTrame picks the known printer states. When no
                ' reply was read ContTrame is still empty and the generic message is kept; any
                ' other value goes through DammiPostaction and MsgCodice and MsgDescrizione.
                If ContTrame = "1A" Then
                    MessErr = "     Richiesta del file PDF a stampante RT non riuscita per comando " + BufCom + "! Stampante BUSY"
                ElseIf ContTrame = cPaperEnd Then
                    MessErr = "     Richiesta del file PDF a stampante RT non riuscita per comando " + BufCom + "! Stampante in FINE CARTA"
                ElseIf ContTrame = cSpoOpen Then
                    MessErr = "     Richiesta del file PDF a stampante RT non riuscita per comando " + BufCom + "! Stampante in SPORTELLO APERTO"
                ElseIf ContTrame = cDispNok Then
                    MessErr = "     Richiesta del file PDF a stampante RT non riuscita per comando " + BufCom + "! Stampante in DISPLAY DISCONNESSO"
                ElseIf ContTrame.Length > 0 Then
                    Try
                        DammiPostaction(RispostaLeggiXML)
                        MessErr = "     Richiesta del file PDF a stampante RT non riuscita per comando " + BufCom + "! Errore: " + MsgCodice + " - " + MsgDescrizione
                    Catch errr As Exception
                        MessErr = "     Richiesta del file PDF a stampante RT non riuscita per comando " + BufCom
                    End Try
                End If
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, MessErr, "", 0)
                End If
            ElseIf ErCodice = 4 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura errata - Numero Azzeramento non delimitato da pipe in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 5 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura errata - Numero Scontrino dematerializzato non delimitato da pipe in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 6 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura errata - Numero Azzeramento non indicato in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 7 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura errata - Numero Scontrino dematerializzato non indicato in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 9 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Struttura errata - Path e Nome File non delimitati da pipe in Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 10 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Lettura PDF Scontrino dematerializzato da RT non riuscita! Dati su SD non trovati per Comando " + BufCom, "", 0)
                End If
            ElseIf ErCodice = 14 Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Path di salvataggio del file PDF non esistente per il Comando " + BufCom, "", 0)
                End If
            End If
            '************
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "Funzione SAVEDOC NON ESEGUITA!", "", 2)
            End If
            ' Ends the PDF path so it never reaches the text path.
            Exit Sub
        End If

        '*************
        ' SALVATAGGIO DOCUMENTI SU FILE TXT
        '*************
        Try
            ' Same start as the XML path: drop the 8 characters of "SAVEDOC:" and take the file
            ' path up to the first pipe.
            BufCom = BufCmd
            BufCmd2 = BufCom.Substring(8)
            Pos = BufCmd2.IndexOf("|")
            If Pos = -1 Then
                ErCodice = 9
                GoTo ErroreSalvaTxt
            End If
            FileName = BufCmd2.Substring(0, Pos)
            PathName = System.IO.Path.GetDirectoryName(FileName)
            ' A missing folder gives code 14, which the text handler logs as a missing TXT path.
            If Directory.Exists(PathName) = False Then
                ErCodice = 14
                GoTo ErroreSalvaTxt
            End If
            ' The rest picks the document kind. The checks below run in order and most take a
            ' fixed-length Substring, so a remainder shorter than a checked length throws and ends
            ' with code 1.
            BufCmd2 = BufCmd2.Substring(Pos + 1)

            '*************
            ' Ultimo scontrino
            '*************
            If BufCmd2 = "US:" Then
                ' "US:" must match exactly, with the same case and nothing after the colon.
                BufferTmp = ""
                Dim InvioOK As Boolean = False
                If CommType = 1 Then
                    ' The "X/" reply is read first to find the number of the last receipt, which
                    ' the next request then asks for.
                    InvioOK = InviaUnoRS232("X/")
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP("X/")
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP("X/")
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR("X/")
                End If
                If InvioOK = False Then
                    ErCodice = 10
                    GoTo ErroreSalvaTxt
                End If
                ' Any status other than "00" gives code 11, which logs the status received.
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame = "00" Then
                    Valore = RitornaCom.Substring(9)
                    ' InStr is 1-based, so Substring(Pos) skips past the first "/": for a payload
                    ' "a/b/..." the value becomes "b/..." and the receipt number is "b", the
                    ' second field.
                    Pos = InStr(1, Valore, "/")
                    Valore = Valore.Substring(Pos)
                    Pos = InStr(1, Valore, "/")
                    StrScontrino = Valore.Substring(0, Pos - 1).Trim
                    Scontrino = System.Convert.ToInt32(StrScontrino)
                Else
                    ErCodice = 11
                    GoTo ErroreSalvaTxt
                End If
                ' The same number opens and closes the range, so only that receipt is asked for;
                ' for receipt 57 the request is "@/1/1//57/57///0/".
                comandoLoop = "@/1/1//" + Scontrino.ToString.Trim + "/" + Scontrino.ToString.Trim + "///0/"
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ' A status other than "00" to the query gives code 13 before any polling starts.
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    ' An end status stops the loop without adding anything, so a query with no
                    ' matching documents leaves BufferTmp empty.
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        ' The text after the 9-character header loses its last character and gets
                        ' a CRLF, giving one line of the saved file per reply.
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                ' An empty result writes no file and only logs that there is no data. The success
                ' message is logged before the write, so a failed write is followed by an error
                ' line.
                If BufferTmp.Length > 0 Then
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Salvataggio ultimo scontrino su TXT eseguito con successo per comando " + BufCom, "", 0)
                    End If
                    Try
                        ' The writer opens with append False, so an existing file with the same
                        ' name is replaced.
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio ultimo scontrino su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio ultimo scontrino su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Ultima fattura
            '*************
            If BufCmd2 = "UF:" Then
                ' Same flow as "US:", but the invoice number is read from the fourth "/" field of
                ' the "X/" reply.
                BufferTmp = ""
                Dim InvioOK As Boolean = False
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232("X/")
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP("X/")
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP("X/")
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR("X/")
                End If
                If InvioOK = False Then
                    ErCodice = 10
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame = "00" Then
                    ' Each InStr and Substring pair skips one more "/" field, so after three skips
                    ' the text starts at the fourth field.
                    Valore = RitornaCom.Substring(9)
                    Pos = InStr(1, Valore, "/")
                    Valore = Valore.Substring(Pos)
                    Pos = InStr(1, Valore, "/")
                    Valore = Valore.Substring(Pos)
                    Pos = InStr(1, Valore, "/")
                    Valore = Valore.Substring(Pos)
                    Pos = InStr(1, Valore, "/")
                    StrFattura = Valore.Substring(0, Pos - 1).Trim
                    Documento = System.Convert.ToInt32(StrFattura)
                Else
                    ErCodice = 11
                    GoTo ErroreSalvaTxt
                End If
                ' The same number opens and closes the range, so only that invoice is asked for,
                ' e.g. "@/1/2//12/12///0/" for invoice 12.
                comandoLoop = "@/1/2//" + Documento.ToString.Trim + "/" + Documento.ToString.Trim + "///0/"
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ' Polling follows at once; its status handling is the same as in the other text
                ' branches.
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Salvataggio ultima fattura su TXT eseguito con successo per comando " + BufCom, "", 0)
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio ultima fattura su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio ultima fattura su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Ultimi N scontrini (da 1 a 10)
            '*************
            If BufCmd2.Substring(0, 2).ToUpper = "US" And BufCmd2.Length > 3 Then
                ' Code 1 is set in advance so that a missing colon or a non-digit character jumps
                ' straight to the handler.
                ErCodice = 1
                BufElab = BufCmd2.Substring(2)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                ' For "US5:" the remainder after "US" is "5:", InStr finds the colon at 1-based
                ' position 2, and StrNum becomes "5".
                StrNum = BufElab.Substring(0, Pos - 1)
                For Indice = 0 To StrNum.Length - 1
                    Pos = InStr(1, "1234567890", StrNum.Substring(Indice, 1))
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                Next
                Contato = System.Convert.ToInt32(StrNum)
                ' Values outside 1 to 10, "US0:" included, give code 2.
                If Contato > 10 Or Contato < 1 Then
                    ErCodice = 2
                    GoTo ErroreSalvaTxt
                End If
                Dim InvioOK As Boolean = False
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232("X/")
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP("X/")
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP("X/")
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR("X/")
                End If
                If InvioOK = False Then
                    ErCodice = 10
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame = "00" Then
                    Valore = RitornaCom.Substring(9)
                    Pos = InStr(1, Valore, "/")
                    Valore = Valore.Substring(Pos)
                    Pos = InStr(1, Valore, "/")
                    StrScontrino = Valore.Substring(0, Pos - 1).Trim
                    Scontrino = System.Convert.ToInt32(StrScontrino)
                    ScontFina = Scontrino
                    ' Example: last receipt 50 with a count of 5 gives 46 to 50; last receipt 3
                    ' with a count of 10 is clipped to 1 to 3, since numbering starts at 1.
                    If Contato >= Scontrino Then
                        ScontIniz = 1
                    Else
                        ScontIniz = Scontrino - Contato + 1
                    End If
                    Contato = ScontFina - ScontIniz + 1
                Else
                    ErCodice = 11
                    GoTo ErroreSalvaTxt
                End If
                ' For the 46 to 50 example the request is "@/1/1//46/50///0/".
                comandoLoop = "@/1/1//" + ScontIniz.ToString.Trim + "/" + ScontFina.ToString.Trim + "///0/"
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Salvataggio ultimi scontrini su TXT eseguito con successo per comando " + BufCom, "", 0)
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio ultimi scontrini su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio ultimi scontrini su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Fattura per numero e data o chiusura
            '*************
            If BufCmd2.Substring(0, 7).ToUpper = "FATTURA" Then
                BufferTmp = ""
                ErCodice = 1
                BufElab = BufCmd2.Substring(7)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                ' For "FATTURA12:DATA..." the number is "12" and BufElab continues with "DATA...".
                StrFattura = BufElab.Substring(0, Pos - 1)
                BufElab = BufElab.Substring(Pos)
                If StrFattura.Length = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                For Indice = 0 To StrFattura.Length - 1
                    Pos = InStr(1, "1234567890", StrFattura.Substring(Indice, 1))
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                Next
                ' Digits only have passed the loop above (code 1 otherwise); zero then gives code
                ' 3.
                Documento = System.Convert.ToInt64(StrFattura)
                ErCodice = 3
                If Documento = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                ' "DATA" is compared after ToUpper, while "CHIUSURA" below is compared as written,
                ' so only upper case passes there.
                If BufElab.Substring(0, 4).ToUpper = "DATA" Then
                    StrDataI = BufElab.Substring(4)
                    ErCodice = 4
                    ' The date part must be exactly 9 characters, DDMMYYYY plus the closing colon,
                    ' so nothing may follow that colon.
                    If StrDataI.Length <> 9 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ' Removes the closing colon, leaving the eight date digits.
                    StrDataI = StrDataI.Substring(0, StrDataI.Length - 1)
                    DataIniz = StrDataI.Substring(0, 2) + "/" + StrDataI.Substring(2, 2) + "/" + StrDataI.Substring(4, 4)
                    ' Turns DDMMYYYY into DDMMYY by keeping day, month and the last two digits of
                    ' the year; the digits "12345678" become "123478".
                    StrDataI = StrDataI.Substring(0, 4) + StrDataI.Substring(6, 2)
                    ' The number and the date each fill both ends of a range, so one invoice on
                    ' one day is asked for: "@/5/0//12/12/DDMMYY/DDMMYY/0/".
                    comandoLoop = "@/5/0//" + Documento.ToString.Trim + "/" + Documento.ToString.Trim + "/" + StrDataI + "/" + StrDataI + "/0/"
                    Contato = 1
                ElseIf BufElab.Substring(0, 8) = "CHIUSURA" Then
                    ' Takes the text after "CHIUSURA" up to the next colon and trims it; an empty
                    ' result gives code 5.
                    StrChiusura = BufElab.Substring(8)
                    ErCodice = 5
                    Pos = InStr(1, StrChiusura, ":")
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    StrChiusura = StrChiusura.Substring(0, Pos - 1).Trim
                    If StrChiusura.Length = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ' A non-numeric value throws and ends with code 1, not 5; a zero closure is
                    ' not rejected in this branch.
                    Chiusura = System.Convert.ToInt32(StrChiusura)
                    ' Closure 7 and invoice 12 give "@/4/7/7/12/12///0/".
                    comandoLoop = "@/4/" + Chiusura.ToString.Trim + "/" + Chiusura.ToString.Trim + "/" + Documento.ToString.Trim + "/" + Documento.ToString.Trim + "///0/"
                    Contato = 2
                Else
                    ErCodice = 1
                    GoTo ErroreSalvaTxt
                End If
                Dim InvioOK As Boolean = False
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    ' Contato only chooses between the date and closure wording of the success
                    ' log.
                    If Contato = 1 Then
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio fattura per data su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                    Else
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio fattura per chiusura su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio fattura su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio fattura su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Scontrino per numero e data o chiusura
            '*************
            If BufCmd2.Substring(0, 9).ToUpper = "SCONTRINO" Then
                ' Same shape and parsing as the FATTURA branch, with "SCONTRINO" 9 characters
                ' long; a zero number gives code 6.
                BufferTmp = ""
                ErCodice = 1
                BufElab = BufCmd2.Substring(9)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                StrScontrino = BufElab.Substring(0, Pos - 1)
                BufElab = BufElab.Substring(Pos)
                If StrScontrino.Length = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                For Indice = 0 To StrScontrino.Length - 1
                    Pos = InStr(1, "1234567890", StrScontrino.Substring(Indice, 1))
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                Next
                ' ToInt64 accepts long digit strings, but CInt then throws OverflowException above
                ' the Int32 range, ending with code 1.
                Scontrino = CInt(System.Convert.ToInt64(StrScontrino))
                ErCodice = 6
                If Scontrino = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                If BufElab.Substring(0, 4).ToUpper = "DATA" Then
                    StrDataI = BufElab.Substring(4)
                    ErCodice = 4
                    If StrDataI.Length <> 9 Then
                        GoTo ErroreSalvaTxt
                    End If
                    StrDataI = StrDataI.Substring(0, StrDataI.Length - 1)
                    DataIniz = StrDataI.Substring(0, 2) + "/" + StrDataI.Substring(2, 2) + "/" + StrDataI.Substring(4, 4)
                    StrDataI = StrDataI.Substring(0, 4) + StrDataI.Substring(6, 2)
                    ' By date the query is "@/3/0//n/n/DDMMYY/DDMMYY/0/" with the receipt number
                    ' in both range ends.
                    comandoLoop = "@/3/0//" + Scontrino.ToString.Trim + "/" + Scontrino.ToString.Trim + "/" + StrDataI + "/" + StrDataI + "/0/"
                    Contato = 1
                ElseIf BufElab.Substring(0, 8) = "CHIUSURA" Then
                    StrChiusura = BufElab.Substring(8)
                    ErCodice = 5
                    Pos = InStr(1, StrChiusura, ":")
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    StrChiusura = StrChiusura.Substring(0, Pos - 1).Trim
                    If StrChiusura.Length = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    Chiusura = System.Convert.ToInt32(StrChiusura)
                    ' By closure the query is "@/2/c/c/n/n///0/", with closure and receipt each
                    ' filling both ends of a range.
                    comandoLoop = "@/2/" + Chiusura.ToString.Trim + "/" + Chiusura.ToString.Trim + "/" + Scontrino.ToString.Trim + "/" + Scontrino.ToString.Trim + "///0/"
                    Contato = 2
                Else
                    ErCodice = 1
                    GoTo ErroreSalvaTxt
                End If
                Dim InvioOK As Boolean = False
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    If Contato = 1 Then
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio scontrino per data su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                    Else
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio scontrino per chiusura su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio scontrino su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio scontrino su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Nota di credito per numero e data o chiusura
            '*************
            If BufCmd2.Substring(0, 11).ToUpper = "NOTACREDITO" Then
                ' Same shape again, with the 11 characters of "NOTACREDITO"; a zero number gives
                ' code 7.
                BufferTmp = ""
                ErCodice = 1
                BufElab = BufCmd2.Substring(11)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                StrNotaCredito = BufElab.Substring(0, Pos - 1)
                BufElab = BufElab.Substring(Pos)
                If StrNotaCredito.Length = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                For Indice = 0 To StrNotaCredito.Length - 1
                    Pos = InStr(1, "1234567890", StrNotaCredito.Substring(Indice, 1))
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                Next
                ' As for receipts, a value above the Int32 range passes ToInt64 but overflows in
                ' CInt, ending with code 1.
                NotaCredito = CInt(System.Convert.ToInt64(StrNotaCredito))
                ErCodice = 7
                If NotaCredito = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                If BufElab.Substring(0, 4).ToUpper = "DATA" Then
                    StrDataI = BufElab.Substring(4)
                    ErCodice = 4
                    If StrDataI.Length <> 9 Then
                        GoTo ErroreSalvaTxt
                    End If
                    StrDataI = StrDataI.Substring(0, StrDataI.Length - 1)
                    DataIniz = StrDataI.Substring(0, 2) + "/" + StrDataI.Substring(2, 2) + "/" + StrDataI.Substring(4, 4)
                    StrDataI = StrDataI.Substring(0, 4) + StrDataI.Substring(6, 2)
                    ' By date the query starts with "@/7/0//"; the number and the DDMMYY date fill
                    ' both ends of their ranges.
                    comandoLoop = "@/7/0//" + NotaCredito.ToString.Trim + "/" + NotaCredito.ToString.Trim + "/" + StrDataI + "/" + StrDataI + "/0/"
                    Contato = 1
                ElseIf BufElab.Substring(0, 8) = "CHIUSURA" Then
                    StrChiusura = BufElab.Substring(8)
                    ErCodice = 5
                    Pos = InStr(1, StrChiusura, ":")
                    If Pos = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    StrChiusura = StrChiusura.Substring(0, Pos - 1).Trim
                    If StrChiusura.Length = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    Chiusura = System.Convert.ToInt32(StrChiusura)
                    ' By closure the query starts with "@/6/", closure first and then the number,
                    ' each repeated.
                    comandoLoop = "@/6/" + Chiusura.ToString.Trim + "/" + Chiusura.ToString.Trim + "/" + NotaCredito.ToString.Trim + "/" + NotaCredito.ToString.Trim + "///0/"
                    Contato = 2
                Else
                    ErCodice = 1
                    GoTo ErroreSalvaTxt
                End If
                Dim InvioOK As Boolean = False
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    If Contato = 1 Then
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio nota di credito per data su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                    Else
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio nota di credito per chiusura su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio nota di credito su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio nota di credito su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Fatture per chiusura o dalla data alla data
            '*************
            If BufCmd2.Substring(0, 8).ToUpper = "FATTURE:" Then
                ' Forms accepted: "FATTURE:CHIUSURA<c>:" for the invoices of one closure, or
                ' "FATTURE:DATA<DDMMYYYY>:DATA<DDMMYYYY>:" for a date range.
                Dim InvioOK As Boolean = False
                BufferTmp = ""
                ErCodice = 1
                ' The search is case-sensitive and anywhere in the text, while the next step
                ' assumes "CHIUSURA" sits right after "FATTURE:", skipping 8 plus 8 characters.
                Pos = BufCmd2.IndexOf("CHIUSURA")
                If Pos <> -1 Then
                    BufElab = BufCmd2.Substring(16)
                    Pos = BufElab.IndexOf(":")
                    If Pos = -1 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ErCodice = 5
                    StrChiusura = BufElab.Substring(0, Pos)
                    If StrChiusura.Length = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ' A non-numeric closure throws and ends with code 1; unlike the single-invoice
                    ' branch, zero here is rejected with code 5.
                    Chiusura = System.Convert.ToInt32(StrChiusura)
                    If Chiusura = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ' No document numbers are given, only the closure at both ends:
                    ' "@/4/c/c/////0/".
                    comandoLoop = "@/4/" + Chiusura.ToString.Trim + "/" + Chiusura.ToString.Trim + "/////0/"
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 12
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame <> "00" Then
                        ErCodice = 13
                        GoTo ErroreSalvaTxt
                    End If
                    comandoLoop = "*/"
                    Cicla = True
                    Do While Cicla
                        If CommType = 1 Then
                            InvioOK = InviaUnoRS232(comandoLoop)
                        ElseIf CommType = 2 Then
                            InvioOK = InviaUnoUDP(comandoLoop)
                        ElseIf CommType = 3 Then
                            InvioOK = InviaUnoTCP(comandoLoop)
                        ElseIf CommType = 4 Then
                            InvioOK = InviaUnoTCP_DCR(comandoLoop)
                        End If
                        If InvioOK = False Then
                            ErCodice = 15
                            GoTo ErroreSalvaTxt
                        End If
                        ContTrame = RitornaCom.Substring(0, 2)
                        If ContTrame = "51" Or ContTrame = "52" Then
                            Cicla = False
                        ElseIf ContTrame = "53" Then
                            Cicla = False
                        ElseIf ContTrame = "00" Then
                            DatoRicevuto = RitornaCom.Substring(9)
                            DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                            BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                        Else
                            ErCodice = 16
                            GoTo ErroreSalvaTxt
                        End If
                    Loop
                    If BufferTmp.Length > 0 Then
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio fatture per Chiusura " + Chiusura.ToString.Trim + " su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                        Try
                            Using sw As StreamWriter = New StreamWriter(FileName, False)
                                sw.Write(BufferTmp)
                                sw.Flush()
                                sw.Close()
                            End Using
                        Catch ex As Exception
                            If OrCompattoVerboso > 0 Then
                                ScriviLog(1, "     Errore nel salvataggio fatture per Chiusura " + Chiusura.ToString.Trim + " su TXT per comando " + BufCom, "", 0)
                            End If
                        End Try
                    Else
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Nessun dato per salvataggio fatture per Chiusura " + Chiusura.ToString.Trim + " su TXT per comando " + BufCom, "", 0)
                        End If
                    End If
                    Exit Sub
                End If
                ErCodice = 1
                ' Date-range form: each date is "DATA" followed by eight digits and a colon, with
                ' "DATA" compared as written.
                BufElab = BufCmd2.Substring(8)
                If BufElab.Substring(0, 4) <> "DATA" Then
                    GoTo ErroreSalvaTxt
                End If
                BufElab = BufElab.Substring(4)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                StrDataI = BufElab.Substring(0, Pos - 1)
                ErCodice = 4
                ' Here the colon is already excluded, so exactly 8 characters are needed; 7 or 9
                ' give code 4.
                If StrDataI.Length <> 8 Then
                    GoTo ErroreSalvaTxt
                End If
                DataIniz = StrDataI.Substring(0, 2) + "/" + StrDataI.Substring(2, 2) + "/" + StrDataI.Substring(4, 4)
                ' DDMMYYYY becomes DDMMYY as in the single-document branches, e.g. "12345678" to
                ' "123478".
                StrDataI = StrDataI.Substring(0, 4) + StrDataI.Substring(6, 2)
                ' Reorders DDMMYY into YYMMDD so that the numbers compare by date: "123478"
                ' becomes 781234. Two-digit years only order correctly within the same century.
                DataIni = System.Convert.ToInt64(StrDataI.Substring(4, 2) + StrDataI.Substring(2, 2) + StrDataI.Substring(0, 2))
                BufElab = BufElab.Substring(Pos)
                ErCodice = 1
                If BufElab.Substring(0, 4) <> "DATA" Then
                    GoTo ErroreSalvaTxt
                End If
                BufElab = BufElab.Substring(4)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                StrDataF = BufElab.Substring(0, Pos - 1)
                ErCodice = 4
                If StrDataF.Length <> 8 Then
                    GoTo ErroreSalvaTxt
                End If
                DataFina = StrDataF.Substring(0, 2) + "/" + StrDataF.Substring(2, 2) + "/" + StrDataF.Substring(4, 4)
                StrDataF = StrDataF.Substring(0, 4) + StrDataF.Substring(6, 2)
                ' Same conversion for the end date, which is then checked against the start.
                DataFin = System.Convert.ToInt64(StrDataF.Substring(4, 2) + StrDataF.Substring(2, 2) + StrDataF.Substring(0, 2))
                ErCodice = 8
                ' A start after the end gives code 8; equal dates are allowed.
                If DataIni > DataFin Then
                    GoTo ErroreSalvaTxt
                End If
                ' The DDMMYY dates go into the range fields with no document numbers:
                ' "@/5/0////start/end/0/".
                comandoLoop = "@/5/0////" + StrDataI + "/" + StrDataF + "/0/"
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Salvataggio fatture dalla data alla data su TXT eseguito con successo per comando " + BufCom, "", 0)
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio fatture dalla data alla data su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio fatture dalla data alla data su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If

            '*************
            ' Scontrini per chiusura o dalla data alla data
            '*************
            If BufCmd2.Substring(0, 10).ToUpper = "SCONTRINI:" Then
                ' Same structure as "FATTURE:" with receipt queries; "SCONTRINI:" is 10
                ' characters, so the closure text starts at 18.
                Dim InvioOK As Boolean = False
                BufferTmp = ""
                ErCodice = 1
                ' As in the invoice branch, the "CHIUSURA" search is case-sensitive and assumes
                ' the word comes right after "SCONTRINI:".
                Pos = BufCmd2.IndexOf("CHIUSURA")
                If Pos <> -1 Then
                    BufElab = BufCmd2.Substring(18)
                    Pos = BufElab.IndexOf(":")
                    If Pos = -1 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ErCodice = 5
                    StrChiusura = BufElab.Substring(0, Pos)
                    If StrChiusura.Length = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ' A non-numeric closure ends with code 1, a zero one with code 5.
                    Chiusura = System.Convert.ToInt32(StrChiusura)
                    If Chiusura = 0 Then
                        GoTo ErroreSalvaTxt
                    End If
                    ' The whole closure is asked for with "@/2/c/c/////0/".
                    comandoLoop = "@/2/" + Chiusura.ToString.Trim + "/" + Chiusura.ToString.Trim + "/////0/"
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 12
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame <> "00" Then
                        ErCodice = 13
                        GoTo ErroreSalvaTxt
                    End If
                    comandoLoop = "*/"
                    Cicla = True
                    Do While Cicla
                        If CommType = 1 Then
                            InvioOK = InviaUnoRS232(comandoLoop)
                        ElseIf CommType = 2 Then
                            InvioOK = InviaUnoUDP(comandoLoop)
                        ElseIf CommType = 3 Then
                            InvioOK = InviaUnoTCP(comandoLoop)
                        ElseIf CommType = 4 Then
                            InvioOK = InviaUnoTCP_DCR(comandoLoop)
                        End If
                        If InvioOK = False Then
                            ErCodice = 15
                            GoTo ErroreSalvaTxt
                        End If
                        ContTrame = RitornaCom.Substring(0, 2)
                        If ContTrame = "51" Or ContTrame = "52" Then
                            Cicla = False
                        ElseIf ContTrame = "53" Then
                            Cicla = False
                        ElseIf ContTrame = "00" Then
                            DatoRicevuto = RitornaCom.Substring(9)
                            DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                            BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                        Else
                            ErCodice = 16
                            GoTo ErroreSalvaTxt
                        End If
                    Loop
                    If BufferTmp.Length > 0 Then
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Salvataggio scontrini per Chiusura " + Chiusura.ToString.Trim + " su TXT eseguito con successo per comando " + BufCom, "", 0)
                        End If
                        Try
                            Using sw As StreamWriter = New StreamWriter(FileName, False)
                                sw.Write(BufferTmp)
                                sw.Flush()
                                sw.Close()
                            End Using
                        Catch ex As Exception
                            If OrCompattoVerboso > 0 Then
                                ScriviLog(1, "     Errore nel salvataggio scontrini per Chiusura " + Chiusura.ToString.Trim + " su TXT per comando " + BufCom, "", 0)
                            End If
                        End Try
                    Else
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Nessun dato per salvataggio scontrini per Chiusura " + Chiusura.ToString.Trim + " su TXT per comando " + BufCom, "", 0)
                        End If
                    End If
                    Exit Sub
                End If
                ErCodice = 1
                ' Date-range form for receipts, parsed the same way as for invoices.
                BufElab = BufCmd2.Substring(10)
                If BufElab.Substring(0, 4) <> "DATA" Then
                    GoTo ErroreSalvaTxt
                End If
                BufElab = BufElab.Substring(4)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                StrDataI = BufElab.Substring(0, Pos - 1)
                ErCodice = 4
                If StrDataI.Length <> 8 Then
                    GoTo ErroreSalvaTxt
                End If
                DataIniz = StrDataI.Substring(0, 2) + "/" + StrDataI.Substring(2, 2) + "/" + StrDataI.Substring(4, 4)
                StrDataI = StrDataI.Substring(0, 4) + StrDataI.Substring(6, 2)
                DataIni = System.Convert.ToInt64(StrDataI.Substring(4, 2) + StrDataI.Substring(2, 2) + StrDataI.Substring(0, 2))
                BufElab = BufElab.Substring(Pos)
                ErCodice = 1
                If BufElab.Substring(0, 4) <> "DATA" Then
                    GoTo ErroreSalvaTxt
                End If
                BufElab = BufElab.Substring(4)
                Pos = InStr(1, BufElab, ":")
                If Pos = 0 Then
                    GoTo ErroreSalvaTxt
                End If
                StrDataF = BufElab.Substring(0, Pos - 1)
                ErCodice = 4
                If StrDataF.Length <> 8 Then
                    GoTo ErroreSalvaTxt
                End If
                DataFina = StrDataF.Substring(0, 2) + "/" + StrDataF.Substring(2, 2) + "/" + StrDataF.Substring(4, 4)
                StrDataF = StrDataF.Substring(0, 4) + StrDataF.Substring(6, 2)
                ' End date as YYMMDD, compared with the start just below.
                DataFin = System.Convert.ToInt64(StrDataF.Substring(4, 2) + StrDataF.Substring(2, 2) + StrDataF.Substring(0, 2))
                ErCodice = 8
                If DataIni > DataFin Then
                    GoTo ErroreSalvaTxt
                End If
                ' Receipts for the range are asked for with "@/3/0////start/end/0/".
                comandoLoop = "@/3/0////" + StrDataI + "/" + StrDataF + "/0/"
                If CommType = 1 Then
                    InvioOK = InviaUnoRS232(comandoLoop)
                ElseIf CommType = 2 Then
                    InvioOK = InviaUnoUDP(comandoLoop)
                ElseIf CommType = 3 Then
                    InvioOK = InviaUnoTCP(comandoLoop)
                ElseIf CommType = 4 Then
                    InvioOK = InviaUnoTCP_DCR(comandoLoop)
                End If
                If InvioOK = False Then
                    ErCodice = 12
                    GoTo ErroreSalvaTxt
                End If
                ContTrame = RitornaCom.Substring(0, 2)
                If ContTrame <> "00" Then
                    ErCodice = 13
                    GoTo ErroreSalvaTxt
                End If
                comandoLoop = "*/"
                Cicla = True
                Do While Cicla
                    If CommType = 1 Then
                        InvioOK = InviaUnoRS232(comandoLoop)
                    ElseIf CommType = 2 Then
                        InvioOK = InviaUnoUDP(comandoLoop)
                    ElseIf CommType = 3 Then
                        InvioOK = InviaUnoTCP(comandoLoop)
                    ElseIf CommType = 4 Then
                        InvioOK = InviaUnoTCP_DCR(comandoLoop)
                    End If
                    If InvioOK = False Then
                        ErCodice = 15
                        GoTo ErroreSalvaTxt
                    End If
                    ContTrame = RitornaCom.Substring(0, 2)
                    If ContTrame = "51" Or ContTrame = "52" Then
                        Cicla = False
                    ElseIf ContTrame = "53" Then
                        Cicla = False
                    ElseIf ContTrame = "00" Then
                        DatoRicevuto = RitornaCom.Substring(9)
                        DatoRicevuto = DatoRicevuto.Substring(0, DatoRicevuto.Length - 1)
                        BufferTmp = BufferTmp + DatoRicevuto + vbCrLf
                    Else
                        ErCodice = 16
                        GoTo ErroreSalvaTxt
                    End If
                Loop
                If BufferTmp.Length > 0 Then
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Salvataggio scontrini dalla data alla data su TXT eseguito con successo per comando " + BufCom, "", 0)
                    End If
                    Try
                        Using sw As StreamWriter = New StreamWriter(FileName, False)
                            sw.Write(BufferTmp)
                            sw.Flush()
                            sw.Close()
                        End Using
                    Catch ex As Exception
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(1, "     Errore nel salvataggio scontrini dalla data alla data su TXT per comando " + BufCom, "", 0)
                        End If
                    End Try
                Else
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Nessun dato per salvataggio scontrini dalla data alla data su TXT per comando " + BufCom, "", 0)
                    End If
                End If
                Exit Sub
            End If
        Catch EccErrore As Exception
            ' Any exception in the text path, mainly Substring on a text too short or a failed
            ' number conversion, is reported as code 1.
            ErCodice = 1                        'Struttura comando errata
            GoTo ErroreSalvaTxt
        End Try
        ' Reached when the command matches none of the text forms; it ends without any log line.
        Exit Sub

        '*************************
ErroreSalvaTxt:
        ' Text-path handler: one line per code when OrCompattoVerboso is above zero, then the
        ' closing "NON ESEGUITA" line. Codes 11, 13 and 16 include the status received in
        ' ContTrame.
        If ErCodice = 1 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Struttura Errata Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 2 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Numero Scontrini errato in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 3 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Numero Fattura errato in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 4 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Struttura Data errata (GGMMAAAA) in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 5 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Numero Chiusura Giornaliera errato in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 6 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Numero Documento Fiscale errato in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 7 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Numero Scontrino Nota di Credito errato in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 8 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Data finale minore della Data iniziale in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 9 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Struttura errata - Path e Nome File non delimitati da pipe in Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 10 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Errore nell'invio Comando X/ per Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 11 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Risposta Errore " + ContTrame + " nell'invio Comando X/ per Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 12 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Errore nell'invio Comando @/ per Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 13 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Risposta Errore " + ContTrame + " nell'invio Comando @/ per Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 14 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Path di salvataggio del file TXT non esistente per il Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 15 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Errore nell'invio Comando */ per Comando " + BufCom, "", 0)
            End If
        ElseIf ErCodice = 16 Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Risposta Errore " + ContTrame + " nell'invio Comando */ per Comando " + BufCom, "", 0)
            End If
        End If
        '************
        If OrCompattoVerboso > 0 Then
            ' Level 2 is used for the closing line, as in the other two handlers.
            ScriviLog(1, "Funzione SAVEDOC NON ESEGUITA!", "", 2)
        End If
        Exit Sub

    End Sub

End Class
