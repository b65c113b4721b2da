' Sends each line queued in ListBox3 to the printer over the shared TCP stream netstream, waits
' for each fixed-format reply and acts on its two-character code. The flags annullainviato,
' controllocheck and A_Annullare form a small state machine. A printer condition makes the loop
' send the "?/" check until the printer answers "00" and then resend the line. A paper end with a
' certain fiscal status bit instead leads to a "+/" cancel. Conditions are mirrored into marker
' .LOG files, the monitor list and the TAG fields and arrays. The run ends either at errore, which
' drops the connection, or at completato, which writes the response and semaphore, handles any
' cancel and restarts the Importa worker.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.IO.Ports
Imports System.Text
Imports System.Net.Sockets
Imports System.Threading
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports iTextSharp.text.xml

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works through ListBox3 from top to bottom and paces itself only with Thread.Sleep, so the
    ''' calling thread is held for the whole receipt: up to timeoutmax per command plus retries and
    ''' 50 ms pauses. It uses netstream and client1 once ServizioTCPattivo is true. Its results are
    ''' left in shared state: the TAG fields and TAG_Ecc arrays, the printer-condition flags, the
    ''' marker files and, on completion, TAG_esito and the restarted import cycle.
    ''' </summary>
    Private Sub InviaComandiTCP()
        ' Set when the stream cannot be wrapped or cannot be written. It is checked again at
        ' fine_file, where it turns an early end into the errore path that closes the connection
        ' instead of completing the receipt.
        Dim comprendierror As Boolean = False
        Dim tOpPath As String = ""
        Dim line As String = ""
        Dim i As Integer = 0
        ' Cancel stage. 0 means none. 1 means a paper end was seen with fiscal status bit 4 set. 2
        ' means the following check answered "00". 3 means the "+/" cancel has been sent. Stage 3
        ' makes completato report ANNULLATO and rewrite BufferTemp to PathImportaAnnullato.
        Dim A_Annullare As Integer = 0
        Dim st As Integer = 0
        Dim lin As String = ""
        ' When true, the next pass sends the "?/" check instead of a queued line and steps the
        ' index back, so no queued line is consumed by the check.
        Dim annullainviato As Boolean = False
        ' True while the command in flight is that check. Reply handlers use it to decide whether
        ' to step back for the original line or simply ask for another check.
        Dim controllocheck As Boolean = False
        Dim DiversaDaOk As Boolean = False
        Dim mystream As BinaryReader = Nothing
        Dim mystreamw As BinaryWriter = Nothing
        ' Declared with upper bound 1024, so the array holds 1025 bytes. Each Read takes at most
        ' that many, and the pieces are appended to lettoantistorico until the reply is long
        ' enough.
        Dim readbuffer(1024) As Byte
        Dim byteslette As Long = 0
        Dim lettoantistorico As String = ""
        Dim ComandoTcp As String = ""
        Dim timeout As Boolean = False
        ' Wait budget in milliseconds. Only the 10 ms sleeps count towards it, so time spent
        ' reading is not included.
        Dim timeoutmax As Long = 0
        Dim timeoutattual As Long = 0
        ' Timeout retries left. It is reset to 3 only when bytes arrive, so silent timeouts on
        ' successive commands keep counting down together.
        Dim nummaxriprova As Integer = 3
        Dim ReplyTcpIP As String = ""
        Dim received As Boolean = False
        Dim NomeFileStato As String = ""
        Dim qfile As Boolean = False
        ' Cleared by any recorded error or caught exception. When the run is not cancelled, it
        ' decides between OK and NON OK in TAG_esito.
        Dim scontrinooK As Boolean = True
        Dim errore_completo As String = ""
        Dim lin_scontrino As String = ""
        ' The three fields of the latest reply. They feed the TAG fields, the TAG_Ecc error
        ' records and the status bit tests.
        Dim COM_REPLY As String = ""
        Dim COM_DEVICESTATUS As String = ""
        Dim COM_FISCALSTATUS As String = ""
        Dim lincomp As String = ""
        Dim tempstringa As String = ""
        Dim messlog As String
        Dim esito As Boolean

        ' Marker files go to the first non-empty folder of CartellaLOG, CartellaRicerca and
        ' AppPath. The .FMN file written at completato uses CartellaLOG directly.
        If CartellaLOG.Length > 0 Then
            tOpPath = CartellaLOG
        Else
            If CartellaRicerca.Length > 0 Then
                tOpPath = CartellaRicerca
            Else
                tOpPath = AppPath
            End If
        End If
        ' Both flags make completato report ANNULLATO and send "+/" through InviaUnoTCP. annullo
        ' is set after an error handled with AnnulloSuErrore, and RistampaSuTimeout after a
        ' timeout with AnnulloRistampaSuTimeout.
        Dim annullo As Boolean = False
        Dim RistampaSuTimeout As Boolean = False

        If OrCompattoVerboso > 0 Then ScriviLog(1, "     Inizio elaborazione file caricato, numero record " & ListBox3.Items.Count.ToString.Trim, "", 2)
        ' Checked again after ApriTCPIP. If the service is still not active, nothing is sent and
        ' the method ends at errore.
        If Not ServizioTCPattivo Then ApriTCPIP()
        If Not ServizioTCPattivo Then GoTo errore

        comprendierror = False
        ' Reader and writer both wrap netstream. A failure creating either one routes to errore
        ' before the first command is sent.
        Try
            mystreamw = New BinaryWriter(netstream)
            mystream = New BinaryReader(netstream)
        Catch ex As Exception
            comprendierror = True
        End Try
        If comprendierror Then GoTo errore
        ' The default wait. It may be raised for a single command below and is restored to
        ' TimeoutRisposta after every wait.
        timeoutmax = TimeoutRisposta
        Dim riga_singola As String = ""
        Dim DevId As Integer = 0
        ' The upper bound is taken once, when the loop starts. Passes that send a check or a
        ' cancel step i back first. Handlers that want a line resent also subtract one, because
        ' Next i at rifaico adds one again.
        For i = 0 To ListBox3.Items.Count - 1
            ' Stage 2 means the check after a paper end came back "00". This pass sends the "+/"
            ' cancel without consuming a queued line and moves to stage 3. A "00" reply to the
            ' cancel then ends the file.
            If A_Annullare = 2 Then
                i -= 1
                line = PrimoCarattere & "+/" : riga_singola = "+/"
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/", "", 0)
                A_Annullare = 3
            Else
                If Not annullainviato Then
                    ' Normal pass. riga_singola keeps the bare queued line for the "5/" test,
                    ' while line carries the PrimoCarattere prefix that is actually sent.
                    line = PrimoCarattere & ListBox3.Items(i).ToString.Trim : riga_singola = ListBox3.Items(i).ToString.Trim
                    controllocheck = False
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "Elaboro comando <" & line & "> - Riga: " & (i + 1).ToString.Trim, "", 0)
                Else
                    ' Check pass. For a paper end on line k, the handler leaves i at k-1 and Next
                    ' gives k. This branch sets k-1 again and sends "?/". The check repeats until
                    ' it answers "00", after which Next gives k and line k is sent again.
                    i -= 1 : annullainviato = False
                    controllocheck = True
                    line = PrimoCarattere & "?/" : riga_singola = "?/"
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Check '?/'", "", 0)
                End If
            End If

            If line.Length > 0 Then
                ' Every command is sent ending in a slash: "X" becomes "X/", while "0/1/" is left
                ' as it is. The exact-match and length tests on ComandoTcp further down rely on
                ' this form.
                If line.Substring(line.Length - 1, 1) <> "/" Then line &= "/"
                ComandoTcp = line

                ' With the new firmware, a "5/" command whose first field is a positive device
                ' number gets a 130000 ms wait when aPOS for that device is 1. Example: "5/3/100/"
                ' leaves riga_singola "3/100/", st=1 and DevId=3, so aPOS(2) is checked. A missing
                ' or unparsable number keeps the default wait.
                If ModelloNewFW Then
                    If riga_singola.Length > 1 Then
                        If riga_singola.Substring(0, 2) = "5/" Then
                            riga_singola = riga_singola.Substring(2)
                            st = riga_singola.IndexOf("/")
                            If st = -1 Then st = riga_singola.Length
                            If st > 0 AndAlso Integer.TryParse(riga_singola.Substring(0, st), DevId) AndAlso DevId > 0 Then
                                If aPOS(DevId - 1) = 1 Then timeoutmax = 130000
                            End If
                        End If
                    End If
                End If

                ' Reset for each command. lettoantistorico gathers the pieces of one reply only.
                timeout = False
                timeoutattual = 0
                comprendierror = False
                received = False
                ReplyTcpIP = ""
                lettoantistorico = ""

                ' Any exception in this block ends up in the catch below, including a failed
                ' hex parse. It is logged and marks the receipt as not OK; execution then
                ' continues at Next i.
                Try

                    If netstream.CanWrite Then
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Cassa collegata OK, mando comando", "", 0)
                        ' The command goes out as bytes in Encoding.Default, the same encoding
                        ' used to decode the reply.
                        Dim readbuffer1() As Byte = System.Text.Encoding.Default.GetBytes(line)
                        mystreamw.Write(readbuffer1, 0, readbuffer1.Length)
                    Else
                        comprendierror = True
                    End If


                    If Not comprendierror Then
                        If netstream.CanRead Then
                            ' The wait ends once 8 characters or more are read, so a reply
                            ' that arrives in pieces is read whole. Only the 10 ms
                            ' sleeps are counted, so the real wait is at least timeoutmax
                            ' milliseconds. For example, 5000 gives about 500 passes.
                            Do Until received Or timeout
                                If netstream.DataAvailable Then
                                    byteslette = mystream.Read(readbuffer, 0, readbuffer.Length)
                                    ' A Read that returns 0 bytes means the stream has ended. The
                                    ' jump leaves both the Try block and the loop for errore,
                                    ' which marks the service inactive and closes the connection.
                                    If byteslette = 0 Then GoTo errore 'l'altro lato non c'è più si esce subito con errore
                                    lettoantistorico = lettoantistorico & System.Text.Encoding.Default.GetString(readbuffer, 0, CInt(byteslette))
                                    ReplyTcpIP = lettoantistorico
                                    If ReplyTcpIP.Length >= 8 Then received = True
                                    nummaxriprova = 3
                                End If
                                Threading.Thread.Sleep(10)
                                timeoutattual += 10
                                If timeoutattual >= timeoutmax Then timeout = True
                            Loop
                            ' Restored right after the wait, so an extended timeout covers only
                            ' the command it was set for. A resent "5/" command recomputes it at
                            ' the top of the loop.
                            timeoutmax = TimeoutRisposta
                            If timeout Then
                                ' With AnnulloRistampaSuTimeout, a single timeout ends the file at
                                ' once. completato then sends the cancel and, if the cancel is
                                ' answered "00", writes BufferTemp to PathImportaAnnullato so the
                                ' receipt is printed again.
                                If AnnulloRistampaSuTimeout Then
                                    RistampaSuTimeout = True
                                    GoTo fine_file
                                Else
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout su invio comando", "", 0)
                                    ' Up to three retries after a silent wait, 50 ms apart. With
                                    ' AzioneTimeout 0 the same line is sent again, because the
                                    ' decrement undoes Next. Any other value moves on to the next
                                    ' line without resending the one that timed out.
                                    If nummaxriprova > 0 Then
                                        nummaxriprova -= 1
                                        line = ComandoTcp
                                        timeout = False
                                        timeoutattual = 0
                                        comprendierror = False
                                        If AzioneTimeout = 0 Then i -= 1
                                        Threading.Thread.Sleep(50)
                                        GoTo rifaico
                                    Else
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout in ricezione risposta a invio Comando", "", 2)
                                        ' Retries are exhausted. After StampanteOff, the check
                                        ' timer is re-armed for 3 s and the method returns
                                        ' directly: no response is written, errore is not reached
                                        ' and the connection is not closed here.
                                        StampanteOff()

                                        ' When DemoTecnicoAttiva is set, FileInStampa,
                                        ' DataOraImporta and Timer_Check are left untouched.
                                        If Not DemoTecnicoAttiva Then
                                            FileInStampa = False
                                            DataOraImporta = Date.Now
                                            Timer_Check.Interval = 3000
                                            Timer_Check.Enabled = True
                                        End If
                                        Exit Sub
                                    End If
                                End If
                            End If
                            ' The whole raw reply, including any trailing payload, is logged
                            ' before it is parsed.
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Ricevuto messaggio :" & ReplyTcpIP, "", 0)

                            Dim lenringiallo As Integer = ReplyTcpIP.Length
                            If lenringiallo < 8 Then
                                annullainviato = True
                            Else
                                ' The reply has a fixed layout of at least 8 characters: reply
                                ' code at positions 0-1, device status at 3-4 and fiscal status at
                                ' 6-7, with separators in between. For "00/04/0C" the three fields
                                ' are "00", "04" and "0C".
                                COM_REPLY = ReplyTcpIP.Substring(0, 2)
                                COM_DEVICESTATUS = ReplyTcpIP.Substring(3, 2)
                                COM_FISCALSTATUS = ReplyTcpIP.Substring(6, 2)

                                ' With FileResponse 1, the codes of the latest reply are kept in
                                ' the TAG fields for ScriviResponse, whether the reply is OK or an
                                ' error.
                                If FileResponse = 1 Then
                                    TAG_reply = COM_REPLY
                                    TAG_devicestatus = COM_DEVICESTATUS
                                    TAG_fiscalstatus = COM_FISCALSTATUS
                                End If

                                ' Reply "00" means the printer accepted the command. Any pending
                                ' check request is cleared, and every condition flag and enabled
                                ' marker file is reset.
                                If COM_REPLY = "00" Then
                                    annullainviato = False
                                    lincomp = ""
                                    ' The payload after the three fields. "00/04/0C/123" gives
                                    ' lincomp "123", while an 8- or 9-character reply leaves it
                                    ' empty.
                                    If lenringiallo > 9 Then lincomp = ReplyTcpIP.Substring(9)

                                    ' Chr(2) and Chr(3) are the STX and ETX control characters.
                                    ' The stripped copy is what goes into the t09X buffer.
                                    tempstringa = Replace(ReplyTcpIP, Chr(2), "")
                                    tempstringa = Replace(tempstringa, Chr(3), "")

                                    messlog = "Stampante connessa via TCPIP"
                                    DiversaDaOk = False
                                    ' A "00" after a non-OK state builds a recovery message naming
                                    ' the conditions that cleared. It reaches the monitor only
                                    ' through DiversaDaOk, further down.
                                    If StatoNonOK Then
                                        DiversaDaOk = True
                                        If FineCarta Then messlog &= " - Carta OK!"
                                        If SportelloAperto Then messlog &= " - Sportello OK!"
                                        If DisplayDisconnesso Then messlog &= " - Display OK!"
                                        If ErroGraveStampante Then messlog &= " - Risolto Errore!"
                                    End If
                                    ' The reset comes after the message is built, because the
                                    ' message reads the old flag values.
                                    FineCarta = False : SportelloAperto = False : ErroreStampante = False : ErroGraveStampante = False : DisplayDisconnesso = False : StatoNonOK = False
                                    AudioDisplay = 0 : AudioErroreGrave = 0 : AudioFineCarta = 0 : AudioSportello = 0
                                    ' Each enabled marker file is deleted on OK. A failure here is
                                    ' swallowed so that handling of the reply goes on.
                                    Try
                                        If FileFineCarta = 1 Then
                                            NomeFileStato = tOpPath & "\Fine_Carta.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If qfile Then System.IO.File.Delete(NomeFileStato)
                                        End If
                                        If FileSportello = 1 Then
                                            NomeFileStato = tOpPath & "\Sportello_Aperto.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If qfile Then System.IO.File.Delete(NomeFileStato)
                                        End If
                                        If FileDisplay = 1 Then
                                            NomeFileStato = tOpPath & "\Display_Non_OK.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If qfile Then System.IO.File.Delete(NomeFileStato)
                                        End If
                                        If FileErroGrave = 1 Then
                                            NomeFileStato = tOpPath & "\Errore_Grave.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If qfile Then System.IO.File.Delete(NomeFileStato)
                                        End If
                                    Catch ex As Exception
                                    End Try

                                    ' Near-paper-end tracking needs both a model name containing
                                    ' RT30 and FileFineCarta set to 1.
                                    If Modello.ToUpper.Contains("RT30") Then
                                        If FileFineCarta = 1 Then

                                            Try
                                                ' Bit 3 (value 8) of the device status drives
                                                ' Quasi_Fine_Carta.LOG, and bits 7 to 4 are dropped
                                                ' first. "18" is 24, minus 16 is 8, so the file is
                                                ' created if absent. "07" stays 7, so an existing
                                                ' file is deleted.
                                                Dim CodHex As Integer = Convert.ToInt32(COM_DEVICESTATUS, 16)
                                                If CodHex >= 128 Then CodHex -= 128
                                                If CodHex >= 64 Then CodHex -= 64
                                                If CodHex >= 32 Then CodHex -= 32
                                                If CodHex >= 16 Then CodHex -= 16

                                                NomeFileStato = tOpPath & "\Quasi_Fine_Carta.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If CodHex >= 8 Then
                                                    If Not qfile Then
                                                        ' The timestamp is zero-padded as dd/MM/yyyy
                                                        ' HH:mm:ss. Files are only written when missing, so
                                                        ' each keeps the time its condition was first seen.
                                                        lin = Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0"c)
                                                        Using sw As StreamWriter = New StreamWriter(NomeFileStato)
                                                            sw.WriteLine(lin & " - QUASI FINE CARTA")
                                                            sw.Close()
                                                        End Using
                                                    End If
                                                Else
                                                    If qfile Then System.IO.File.Delete(NomeFileStato)
                                                End If
                                            Catch ex As Exception

                                            End Try

                                        End If
                                    End If

                                    ' The monitor gets the recovery text only when the previous
                                    ' state was non-OK, so steady OK replies add nothing to it.
                                    If CheckBox92.Checked Then
                                        If DiversaDaOk Then ScriviMonitor(messlog)
                                    End If

                                    ' Maps the command to a TAG slot for ScriviInTAG and, for t,
                                    ' 0, 9 and X, to an entry in the t09X buffer. The tests use
                                    ' ComandoTcp, which includes PrimoCarattere and the trailing
                                    ' slash. The first matching branch wins, and commands matching
                                    ' none of them write nothing.
                                    If FileResponse = 1 Or t09Xce Then 'STAMPA
                                        If ComandoTcp.Substring(0, 2) = "t/" Then
                                            If FileResponse = 1 Then ScriviInTAG(1, lincomp)
                                            If t09Xce Then t09X_buf &= "<t>" & tempstringa & vbCrLf
                                        ElseIf ComandoTcp.Length = 4 And ComandoTcp = "0/1/" Then
                                            If FileResponse = 1 Then ScriviInTAG(2, lincomp)
                                        ElseIf ComandoTcp.Length = 4 And ComandoTcp = "0/2/" Then
                                            If FileResponse = 1 Then ScriviInTAG(15, lincomp)
                                        ElseIf ComandoTcp.Length = 7 AndAlso ComandoTcp.Substring(0, 4) = "0/2/" Then
                                            If ComandoTcp.Substring(0, 4) = "0/2/" Then
                                                If Not ModelloNewFW Then
                                                    If FileResponse = 1 Then ScriviInTAG(16, lincomp)
                                                Else
                                                    If FileResponse = 1 Then ScriviInTAG(15, lincomp)
                                                End If
                                            End If
                                        ElseIf ComandoTcp.Length = 4 And ComandoTcp = "0/3/" Then
                                            If FileResponse = 1 Then ScriviInTAG(17, lincomp)
                                        ElseIf ComandoTcp.Length = 2 And ComandoTcp = "0/" Then
                                            If FileResponse = 1 Then ScriviInTAG(3, lincomp)
                                            If t09Xce Then t09X_buf &= "<0>" & tempstringa & vbCrLf
                                        ElseIf ComandoTcp.Substring(0, 2) = "9/" Then
                                            If FileResponse = 1 Then ScriviInTAG(4, lincomp)
                                            If t09Xce Then t09X_buf &= "<9>" & tempstringa & vbCrLf
                                        ElseIf ComandoTcp.Substring(0, 2) = "X/" Then
                                            If FileResponse = 1 Then ScriviInTAG(5, lincomp)
                                            If t09Xce Then t09X_buf &= "<X>" & tempstringa & vbCrLf
                                        ElseIf ComandoTcp.Substring(0, 2) = "i/" Then
                                            If FileResponse = 1 Then ScriviInTAG(6, lincomp)
                                        ElseIf ComandoTcp.Substring(0, 2) = ",/" Then
                                            ' Only ",/10" and ",/18" commands have slots, 7 and
                                            ' 18. Any other ",/" command writes nothing.
                                            If FileResponse = 1 Then
                                                If ComandoTcp.Length >= 4 Then
                                                    If ComandoTcp.Substring(2, 2) = "10" Then
                                                        ScriviInTAG(7, lincomp)
                                                    ElseIf ComandoTcp.Substring(2, 2) = "18" Then
                                                        ScriviInTAG(18, lincomp)
                                                    End If
                                                End If
                                            End If
                                        ElseIf ComandoTcp.Substring(0, 2) = "e/" Then
                                            If FileResponse = 1 Then ScriviInTAG(19, lincomp)
                                        ElseIf ComandoTcp.Substring(0, 2) = "a/" Then
                                            If FileResponse = 1 Then ScriviInTAG(8, lincomp)
                                        ElseIf ComandoTcp.Substring(0, 2) = "v/" Then 'versione display
                                            If FileResponse = 1 Then ScriviInTAG(9, lincomp)
                                        ElseIf ComandoTcp.Substring(0, 2) = "d/" Then 'numero ultima presa
                                            ' For d/, :/ and {/, the first field after the prefix
                                            ' is saved before ScriviInTAG is called. For example,
                                            ' "d/12/" stores "12" in TAG_CMD_d_DPTnumero.
                                            If FileResponse = 1 Then
                                                Dim testoinp As String = ComandoTcp.Substring(2)
                                                st = testoinp.IndexOf("/")
                                                If st = -1 Then
                                                    TAG_CMD_d_DPTnumero = ""
                                                Else
                                                    TAG_CMD_d_DPTnumero = testoinp.Substring(0, st).Trim
                                                End If
                                                ScriviInTAG(10, lincomp)
                                            End If
                                        ElseIf ComandoTcp.Substring(0, 2) = ":/" Then 'numero presa
                                            If FileResponse = 1 Then
                                                Dim testoinp As String = ComandoTcp.Substring(2)
                                                st = testoinp.IndexOf("/")
                                                If st = -1 Then
                                                    TAG_CMD_2PUNTI_DPTnumero = ""
                                                Else
                                                    TAG_CMD_2PUNTI_DPTnumero = testoinp.Substring(0, st).Trim
                                                End If
                                                ScriviInTAG(11, lincomp)
                                            End If
                                        ElseIf ComandoTcp.Substring(0, 2) = "{/" Then 'numero grafica
                                            If FileResponse = 1 Then
                                                Dim testoinp As String = ComandoTcp.Substring(2)
                                                st = testoinp.IndexOf("/")
                                                If st = -1 Then
                                                    TAG_CMD_GRAFFA_numero = ""
                                                Else
                                                    TAG_CMD_GRAFFA_numero = testoinp.Substring(0, st).Trim
                                                End If
                                                ScriviInTAG(12, lincomp)
                                            End If
                                        ElseIf ComandoTcp.Substring(0, 2) = "z/" Then
                                            ' For z/, the third field after the prefix picks the
                                            ' slot. "z/1/5/2/" peels off "1" and "5", keeps "2"
                                            ' and writes slot 13. A "3" writes slot 14, and
                                            ' anything else writes nothing.
                                            If FileResponse = 1 Then
                                                Dim mycb As Integer = 0
                                                lin_scontrino = ComandoTcp.Substring(2)
                                                st = lin_scontrino.IndexOf("/")
                                                If st > -1 Then
                                                    lin_scontrino = lin_scontrino.Substring(st + 1)
                                                    st = lin_scontrino.IndexOf("/")
                                                    If st > -1 Then
                                                        lin_scontrino = lin_scontrino.Substring(st + 1)
                                                        st = lin_scontrino.IndexOf("/")
                                                        If st > -1 Then
                                                            lin_scontrino = lin_scontrino.Substring(0, st).Trim
                                                            If lin_scontrino = "2" Then
                                                                mycb = 2
                                                            ElseIf lin_scontrino = "3" Then
                                                                mycb = 3
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                If mycb = 2 Then
                                                    ScriviInTAG(13, lincomp)
                                                ElseIf mycb = 3 Then
                                                    ScriviInTAG(14, lincomp)
                                                End If
                                            End If
                                        ElseIf ModelloNewFW AndAlso ComandoTcp.Length >= 4 AndAlso ComandoTcp.Substring(0, 4) = "0/4/" Then 'EEPROM rich
                                            If FileResponse = 1 Then ScriviInTAG(20, lincomp)
                                        End If
                                    End If

                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : OK", "", 0)
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    ' A check answered "00" while stage 1 is pending promotes the
                                    ' cancel to stage 2, so the next pass sends "+/". A "00" reply
                                    ' to that cancel, at stage 3, ends the file.
                                    If controllocheck And A_Annullare = 1 Then A_Annullare = 2
                                    If A_Annullare = 3 Then GoTo fine_file
                                Else
                                    ' Called for every non-00 reply before branching, so
                                    ' PostAction and PostActionError are available to the generic
                                    ' branch and to the error records below.
                                    DammiPostaction(COM_REPLY)
                                    ' 1A means busy. Marker files are cleared, and after 50 ms the
                                    ' loop sends either the same line again or, if the busy reply
                                    ' came to a check, another check.
                                    If COM_REPLY = "1A" Then
                                        Try
                                            If FileFineCarta = 1 Then
                                                NomeFileStato = tOpPath & "\Fine_Carta.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileSportello = 1 Then
                                                NomeFileStato = tOpPath & "\Sportello_Aperto.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileDisplay = 1 Then
                                                NomeFileStato = tOpPath & "\Display_Non_OK.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileErroGrave = 1 Then
                                                NomeFileStato = tOpPath & "\Errore_Grave.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : STAMPANTE BUSY", "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                                        Threading.Thread.Sleep(50)
                                        ' During a check, annullainviato keeps the next pass on
                                        ' "?/". Otherwise the decrement resends the same line with
                                        ' no check in between.
                                        If controllocheck Then
                                            annullainviato = True
                                        Else
                                            i -= 1
                                            annullainviato = False
                                        End If

                                        GoTo rifaico
                                    ElseIf COM_REPLY = "78" Or COM_REPLY = "70" Or COM_REPLY = "A7" Then

                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : PERIODO INATTIVO", "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                                        FineCarta = False : SportelloAperto = False : ErroGraveStampante = False : DisplayDisconnesso = False : StatoNonOK = False
                                        If CheckBox92.Checked Then
                                            DiversaDaOk = False
                                            If ListBox1.Items.Count > 0 Then
                                                ' The monitor line is skipped when the ListBox4
                                                ' entry at index ListBox1.Items.Count - 1 already
                                                ' holds the same text. A condition that keeps being
                                                ' reported is therefore shown once.
                                                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa TCPIP - PERIODO INATTIVO!" Then DiversaDaOk = True
                                            End If
                                            If Not DiversaDaOk Then ScriviMonitor("Stampante connessa TCPIP - PERIODO INATTIVO!")
                                        End If
                                        Threading.Thread.Sleep(50)

                                        annullainviato = True
                                        ' Only the original command steps back. A check that gets
                                        ' this reply just requests another check, because the
                                        ' check branch steps back on its own.
                                        If Not controllocheck Then i -= 1
                                        GoTo rifaico
                                    ElseIf COM_REPLY = cPaperEnd Then

                                        ' Paper end. Fine_Carta.LOG is created once and the other
                                        ' markers are removed. The loop then checks until "00"
                                        ' before resending the line, unless a cancel is armed
                                        ' below.
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : CARTA FINITA", "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: SI, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                                        ' StatoNonOK is set so that the next "00" reports the
                                        ' recovery to the monitor.
                                        FineCarta = True : SportelloAperto = False : ErroGraveStampante = False : DisplayDisconnesso = False : StatoNonOK = True
                                        If FileFineCarta = 1 Then
                                            NomeFileStato = tOpPath & "\Fine_Carta.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If Not qfile Then
                                                Try
                                                    lin = Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0"c)
                                                    Using sw As StreamWriter = New StreamWriter(NomeFileStato)
                                                        sw.WriteLine(lin & " - FINE CARTA")
                                                        sw.Close()
                                                    End Using
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        End If

                                        Try
                                            If FileSportello = 1 Then
                                                NomeFileStato = tOpPath & "\Sportello_Aperto.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileDisplay = 1 Then
                                                NomeFileStato = tOpPath & "\Display_Non_OK.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileErroGrave = 1 Then
                                                NomeFileStato = tOpPath & "\Errore_Grave.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                        Catch ex As Exception
                                        End Try

                                        If CheckBox92.Checked Then
                                            DiversaDaOk = False
                                            If ListBox1.Items.Count > 0 Then
                                                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa TCPIP - Fine Carta!" Then DiversaDaOk = True
                                            End If
                                            If Not DiversaDaOk Then ScriviMonitor("Stampante connessa TCPIP - Fine Carta!")
                                        End If

                                        ' Reset on every paper end, so only the latest fiscal
                                        ' status decides whether a cancel follows.
                                        A_Annullare = 0
                                        ' With FineCartaAnnullo 1, bit 2 (value 4) of the fiscal
                                        ' status arms the cancel at stage 1, and bits 7 to 3 are
                                        ' dropped first. "0C" is 12, minus 8 is 4, so it arms.
                                        ' "08" drops to 0, so it does not.
                                        If FineCartaAnnullo = 1 Then
                                            Dim CodHex As Integer = 0
                                            CodHex = Convert.ToInt32(COM_FISCALSTATUS, 16)
                                            If CodHex >= 128 Then CodHex -= 128
                                            If CodHex >= 64 Then CodHex -= 64
                                            If CodHex >= 32 Then CodHex -= 32
                                            If CodHex >= 16 Then CodHex -= 16
                                            If CodHex >= 8 Then CodHex -= 8
                                            If CodHex >= 4 Then A_Annullare = 1
                                        End If
                                        Threading.Thread.Sleep(50)
                                        annullainviato = True
                                        If Not controllocheck Then i -= 1
                                        GoTo rifaico
                                    ElseIf COM_REPLY = cSpoOpen Then
                                        ' Door open. Same pattern as paper end: only
                                        ' Sportello_Aperto.LOG is kept, and the loop checks until
                                        ' "00", then resends.
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : SPORTELLO APERTO", "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: APERTO, Display: CONNESSO, Errore grave: NO", "", 0)

                                        SportelloAperto = True : FineCarta = False : ErroGraveStampante = False : DisplayDisconnesso = False : StatoNonOK = True
                                        If FileSportello = 1 Then
                                            NomeFileStato = tOpPath & "\Sportello_Aperto.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If Not qfile Then
                                                Try
                                                    lin = Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0"c)
                                                    Using sw As StreamWriter = New StreamWriter(NomeFileStato)
                                                        sw.WriteLine(lin & " - SPORTELLO APERTO")
                                                        sw.Close()
                                                    End Using
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        End If

                                        Try
                                            If FileFineCarta = 1 Then
                                                NomeFileStato = tOpPath & "\Fine_Carta.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileDisplay = 1 Then
                                                NomeFileStato = tOpPath & "\Display_Non_OK.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileErroGrave = 1 Then
                                                NomeFileStato = tOpPath & "\Errore_Grave.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        If CheckBox92.Checked Then
                                            DiversaDaOk = False
                                            If ListBox1.Items.Count > 0 Then
                                                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa TCPIP - Sportello Stampante aperto!" Then DiversaDaOk = True
                                            End If
                                            If Not DiversaDaOk Then ScriviMonitor("Stampante connessa TCPIP - Sportello Stampante aperto!")
                                        End If

                                        Threading.Thread.Sleep(50)
                                        annullainviato = True
                                        If Not controllocheck Then i -= 1
                                        GoTo rifaico
                                    ElseIf COM_REPLY = cDispNok Then
                                        ' Display disconnected. Same pattern: Display_Non_OK.LOG
                                        ' is the only marker kept, and the loop checks until "00",
                                        ' then resends.
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : DISPLAY NON CONNESSO", "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: DISCONNESSO, Errore grave: NO", "", 0)

                                        DisplayDisconnesso = True : FineCarta = False : SportelloAperto = False : ErroGraveStampante = False : StatoNonOK = True
                                        If FileDisplay = 1 Then
                                            NomeFileStato = tOpPath & "\Display_Non_OK.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If Not qfile Then
                                                Try
                                                    lin = Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0"c)
                                                    Using sw As StreamWriter = New StreamWriter(NomeFileStato)
                                                        sw.WriteLine(lin & " - DISPLAY DISCONNESSO")
                                                        sw.Close()
                                                    End Using
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        End If
                                        Try
                                            If FileFineCarta = 1 Then
                                                NomeFileStato = tOpPath & "\Fine_Carta.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileSportello = 1 Then
                                                NomeFileStato = tOpPath & "\Sportello_Aperto.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileErroGrave = 1 Then
                                                NomeFileStato = tOpPath & "\Errore_Grave.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        If CheckBox92.Checked Then
                                            DiversaDaOk = False
                                            If ListBox1.Items.Count > 0 Then
                                                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa TCPIP - Display disconnesso!" Then DiversaDaOk = True
                                            End If
                                            If Not DiversaDaOk Then ScriviMonitor("Stampante connessa TCPIP - Display disconnesso!")
                                        End If

                                        Threading.Thread.Sleep(50)
                                        annullainviato = True
                                        If Not controllocheck Then i -= 1
                                        GoTo rifaico
                                    ElseIf COM_REPLY = "2A" Or COM_REPLY = "2B" Or COM_REPLY = "2D" Or COM_REPLY = "2E" Or COM_REPLY = "2F" Or COM_REPLY = "30" Or COM_REPLY = "31" Or COM_REPLY = "32" Or COM_REPLY = "3C" Or COM_REPLY = "57" Or COM_REPLY = "58" Or COM_REPLY = "59" Or COM_REPLY = "5A" Then
                                        ErroGraveStampante = True : FineCarta = False : SportelloAperto = False : DisplayDisconnesso = False : StatoNonOK = True
                                        If FileErroGrave = 1 Then
                                            If COM_REPLY = "2A" Then
                                                errore_completo = "Codice Errore 42: Tastiera scollegata"
                                            ElseIf COM_REPLY = "2B" Then
                                                errore_completo = "Codice Errore 43: Problema Batteria Tampone"
                                            ElseIf COM_REPLY = "2D" Then
                                                errore_completo = "Codice Errore 45: Errore Taglierina"
                                            ElseIf COM_REPLY = "2E" Then
                                                errore_completo = "Codice Errore 46: Stampante scollegata"
                                            ElseIf COM_REPLY = "2F" Then
                                                errore_completo = "Codice Errore 47: Stampante surriscaldata"
                                            ElseIf COM_REPLY = "30" Then
                                                errore_completo = "Codice Errore 48: Memoria Fiscale scollegata"
                                            ElseIf COM_REPLY = "31" Then
                                                errore_completo = "Codice Errore 49: Errore Fatale"
                                            ElseIf COM_REPLY = "32" Then
                                                errore_completo = "Codice Errore 50: Jumper inseriti"
                                            ElseIf COM_REPLY = "3C" Then
                                                errore_completo = "Codice Errore 60: Memoria Fiscale esaurita"
                                            ElseIf COM_REPLY = "57" Then
                                                errore_completo = "Codice Errore 87: SD piena"
                                            ElseIf COM_REPLY = "58" Then
                                                errore_completo = "Codice Errore 88: SD vecchia"
                                            ElseIf COM_REPLY = "59" Then
                                                errore_completo = "Codice Errore 89: SD oltre i limiti"
                                            ElseIf COM_REPLY = "5A" Then
                                                errore_completo = "Codice Errore 90: Fiscal COMM problem"
                                            End If
                                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : " & errore_completo, "", 0)
                                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: SI", "", 0)

                                            NomeFileStato = tOpPath & "\Errore_Grave.LOG"
                                            qfile = System.IO.File.Exists(NomeFileStato)
                                            If Not qfile Then
                                                Try
                                                    lin = Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0"c)
                                                    Using sw As StreamWriter = New StreamWriter(NomeFileStato)
                                                        sw.WriteLine(lin & " - " & errore_completo)
                                                        sw.Close()
                                                    End Using
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        End If

                                        Try
                                            If FileFineCarta = 1 Then
                                                NomeFileStato = tOpPath & "\Fine_Carta.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileSportello = 1 Then
                                                NomeFileStato = tOpPath & "\Sportello_Aperto.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                            If FileDisplay = 1 Then
                                                NomeFileStato = tOpPath & "\Display_Non_OK.LOG"
                                                qfile = System.IO.File.Exists(NomeFileStato)
                                                If qfile Then System.IO.File.Delete(NomeFileStato)
                                            End If
                                        Catch ex As Exception
                                        End Try

                                        If CheckBox92.Checked Then
                                            DiversaDaOk = False
                                            If ListBox1.Items.Count > 0 Then
                                                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa TCPIP - Errore grave, richiesto intervento tecnico." Then DiversaDaOk = True
                                            End If
                                            If Not DiversaDaOk Then ScriviMonitor("Stampante connessa TCPIP - Errore grave, richiesto intervento tecnico.")
                                        End If
                                        ' With FileResponse 1, the failing line is recorded in the
                                        ' TAG_Ecc arrays at TAG_Ecc_pnt with its 1-based row (i +
                                        ' 1), and the pointer then advances. The run continues at
                                        ' completato, where the cleared scontrinooK gives NON OK.
                                        annullainviato = False
                                        If FileResponse = 1 Then
                                            scontrinooK = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = CInt(i + 1)
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ComandoTcp
                                            aTAG_Eccreply(TAG_Ecc_pnt) = COM_REPLY
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = COM_DEVICESTATUS
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = COM_FISCALSTATUS
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        GoTo fine_file
                                    Else 'errore generico
                                        ' Any other code follows PostAction. 9 records the error
                                        ' and stops. 1 and 5 resend the line. 2 records it and
                                        ' moves on, or stops with AnnulloSuErrore. 3 records it
                                        ' and checks before moving on. 4 checks and then resends.
                                        ' Any other value leaves the index as it is, so the next
                                        ' line follows.
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : " & PostActionError & " - Post Action: " & PostAction.ToString.Trim, "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                                        If PostAction = 9 Then
                                            annullainviato = False
                                            If FileResponse = 1 Then
                                                scontrinooK = False
                                                aTAG_Ecc(TAG_Ecc_pnt) = 1
                                                aTAG_Eccnumriga(TAG_Ecc_pnt) = CInt(i + 1)
                                                aTAG_Ecccom(TAG_Ecc_pnt) = ComandoTcp
                                                aTAG_Eccreply(TAG_Ecc_pnt) = COM_REPLY
                                                aTAG_Eccdevstatus(TAG_Ecc_pnt) = COM_DEVICESTATUS
                                                aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = COM_FISCALSTATUS
                                                aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                                aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                                TAG_Ecc_pnt += 1
                                            End If
                                            GoTo fine_file
                                        ElseIf PostAction = 1 Then 'riprova o ripresenta
                                            i -= 1
                                            annullainviato = False
                                        ElseIf PostAction = 2 Then 'abbandona
                                            If FileResponse = 1 Then
                                                scontrinooK = False
                                                aTAG_Ecc(TAG_Ecc_pnt) = 1
                                                aTAG_Eccnumriga(TAG_Ecc_pnt) = CInt(i + 1)
                                                aTAG_Ecccom(TAG_Ecc_pnt) = ComandoTcp
                                                aTAG_Eccreply(TAG_Ecc_pnt) = COM_REPLY
                                                aTAG_Eccdevstatus(TAG_Ecc_pnt) = COM_DEVICESTATUS
                                                aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = COM_FISCALSTATUS
                                                aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                                aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                                TAG_Ecc_pnt += 1
                                            End If
                                            annullainviato = False
                                            ' With AnnulloSuErrore the file ends here and
                                            ' completato sends "+/". Without it, the failing line
                                            ' is skipped and the next one is sent.
                                            If AnnulloSuErrore Then
                                                annullo = True
                                                GoTo fine_file
                                            End If

                                        ElseIf PostAction = 3 Then
                                            If FileResponse = 1 Then
                                                scontrinooK = False
                                                aTAG_Ecc(TAG_Ecc_pnt) = 1
                                                aTAG_Eccnumriga(TAG_Ecc_pnt) = CInt(i + 1)
                                                aTAG_Ecccom(TAG_Ecc_pnt) = ComandoTcp
                                                aTAG_Eccreply(TAG_Ecc_pnt) = COM_REPLY
                                                aTAG_Eccdevstatus(TAG_Ecc_pnt) = COM_DEVICESTATUS
                                                aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = COM_FISCALSTATUS
                                                aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                                aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                                TAG_Ecc_pnt += 1
                                            End If
                                            Threading.Thread.Sleep(50)
                                            ' The check is sent on the next pass. Because i was
                                            ' not stepped back, the failed line is not resent
                                            ' after the check answers "00".
                                            annullainviato = True
                                            If AnnulloSuErrore Then
                                                annullo = True
                                                GoTo fine_file
                                            End If

                                        ElseIf PostAction = 4 Then
                                            Threading.Thread.Sleep(50)
                                            ' Check first, then resend. The decrement keeps the
                                            ' index on this line for when the check answers "00".
                                            ' If this reply came to a check, another check is sent
                                            ' instead.
                                            If Not controllocheck Then i -= 1
                                            annullainviato = True
                                        ElseIf PostAction = 5 Then 'ignora
                                            i -= 1 : annullainviato = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Reached when the stream cannot be written. comprendierror is set, so
                        ' fine_file sends the run to errore.
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Errore su invio comando. Scontrino abbandonato.", "", 0)
                        GoTo fine_file
                    End If
                Catch ex As Exception
                    scontrinooK = False
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Errore su comando: " & ex.Message, "", 0)
                End Try

            End If
' rifaico sits just before Next i, so every GoTo rifaico ends the pass. Next then adds one to
' whatever index the handler left.
rifaico:
        Next i

fine_file:
        ' The normal end of the list, handlers that stop the receipt and the timeout cancel all
        ' arrive here. Only a failed write turns the arrival into errore.
        If comprendierror Then GoTo errore
        GoTo completato

errore:
        ' Marks the TCP service inactive, so a later run reopens it through ApriTCPIP. It then
        ' closes the stream and the client, ignoring close failures. This path writes no response
        ' and does not re-arm Timer_Check.
        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try
        ' The same duplicate rule as the condition messages: the text is shown only if the watched
        ' ListBox4 entry does not already hold it.
        If CheckBox92.Checked Then
            DiversaDaOk = False
            If ListBox1.Items.Count > 0 Then
                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Errore connessione stampante via TCPIP. Scontrino abbandonato." Then DiversaDaOk = True
            End If
            If Not DiversaDaOk Then ScriviMonitor("Errore connessione stampante via TCPIP. Scontrino abbandonato.")
        End If
        Exit Sub


completato:
        ' Runs after every completed file, cancelled or not, in this order: semaphore, t09X file,
        ' response, then any rewrite or cancel.
        If FileSemaforo = 1 Then ScriviSemaforo()
        If t09Xce And t09X_buf.Length > 0 Then
            ' The file name is CartellaLOG\ followed by Matricola, yyyyMMdd and ".FMN". The file
            ' is overwritten with the whole buffer each time.
            NomeFileStato = CartellaLOG & "\" & Matricola & Date.Now.Year.ToString.Trim & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & ".FMN"
            Try
                Using memowrite As StreamWriter = New StreamWriter(NomeFileStato, False)
                    memowrite.Write(t09X_buf)
                    memowrite.Flush()
                    memowrite.Close()
                End Using
            Catch ex As Exception
            End Try
        End If
        If FileResponse = 1 Then
            ' Precedence: a cancel at stage 3, then annullo or a timeout cancel, give ANNULLATO.
            ' Otherwise scontrinooK decides between OK and NON OK.
            If A_Annullare = 3 Then
                TAG_esito = "ANNULLATO"
            Else
                If annullo Or RistampaSuTimeout Then
                    TAG_esito = "ANNULLATO"
                Else
                    TAG_esito = "OK"
                    If Not scontrinooK Then TAG_esito = "NON OK"
                End If

            End If
            ScriviResponse()
        End If
        If A_Annullare = 3 Then
            Try
                ' After a cancel at stage 3, BufferTemp is written to PathImportaAnnullato,
                ' replacing any earlier content.
                Using memowrite As StreamWriter = New StreamWriter(PathImportaAnnullato, False)
                    memowrite.Write(BufferTemp)
                    memowrite.Flush()
                    memowrite.Close()
                End Using
            Catch ex As Exception
            End Try

        Else
            If annullo Then
                ' A cancel after AnnulloSuErrore goes out through InviaUnoTCP, outside the loop
                ' and its reply handling.
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Errore comando SF20", "", 0)
                esito = InviaUnoTCP("+/")
            ElseIf RistampaSuTimeout Then
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Timeout su risposta a comando SF20", "", 0)
                esito = InviaUnoTCP("+/")
                ' For a timeout cancel, the receipt is written back only when InviaUnoTCP succeeds
                ' and RitornaCom starts with "00".
                If esito Then
                    tempstringa = RitornaCom.Substring(0, 2)
                    If tempstringa = "00" Then
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Avvio ristampa dello scontrino dopo il Timeout su risposta a comando SF20", "", 0)
                        Try
                            Using memowrite As StreamWriter = New StreamWriter(PathImportaAnnullato, False)
                                memowrite.Write(BufferTemp)
                                memowrite.Flush()
                                memowrite.Close()
                            End Using
                        Catch ex As Exception
                        End Try
                    End If

                End If
            End If
        End If
        If OrCompattoVerboso > 0 Then ScriviLog(1, "Fine Elaborazione File " & NomeFileInStampa, "", 2)

        ' Unless DemoTecnicoAttiva is set, the printing flag is released, the import time is
        ' stamped, the Importa worker is restarted when needed and Timer_Check is re-armed at 3000
        ' ms.
        If Not DemoTecnicoAttiva Then
            FileInStampa = False
            DataOraImporta = Date.Now
            ' The worker starts only when StatoServer is 1 and ImportaAttivo is false.
            ' lChiudiImporta and Importabusy are cleared and ImportaAttivo is set before
            ' RunWorkerAsync.
            If StatoServer = 1 And Not ImportaAttivo Then
                lChiudiImporta = False
                Importabusy = False
                ImportaAttivo = True
                Importa.WorkerReportsProgress = True
                Importa.WorkerSupportsCancellation = True
                Importa.RunWorkerAsync()
            End If
            Timer_Check.Interval = 3000
            Timer_Check.Enabled = True
        End If

    End Sub


End Class
