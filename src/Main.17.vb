' Sends each row of ListBox3, in order, to a printer over UDP and reacts to each reply, all inside
' one method of the Main form. Every command takes two exchanges on RXUdpClient. First comes a
' bENQ handshake, repeated until the answer is neither NAK, ERR nor a timeout. Then the command is
' framed by CompletaSF20 and resent while the answer is NAK or ERR. Both waits spin on the shared
' WaitRispostaUDP and WaitRispostaComandoUDP flags, pumping the form's messages with DoEvents, and
' read the answers from RispostaUDP and RispostaComandoUDP. The reply's first two characters
' decide whether the loop moves on, retries the row, sends a check, cancels the receipt or stops,
' and status files, the monitor and the TAG arrays record the outcome. After the loop it writes
' summary files, may send a cancel and write BufferTemp, and re-arms Timer_Check and the Importa
' worker.
Imports System.IO
Imports System.Threading

Partial Public Class Main
    Inherits Form

    ''' <summary>
    ''' Takes no arguments: the rows come from ListBox3 and every setting comes from fields of the
    ''' form. The body often steps the For index back so that a row is sent again, so one index can
    ''' be sent several times before the loop advances. Most early exits use Exit For and still
    ''' reach the closing steps. Only the third consecutive command timeout uses Return, which skips
    ''' them.
    ''' </summary>
    Private Sub InviaComandiUDP()
        Dim NumComando As Integer = 0
        Dim ComandoDaInviare As String = ""
        ' When True, the next pass sends the check command "?/" instead of the next row, and sets
        ' Salta_prossimo_comando so the reply handlers can tell a check reply from a row reply.
        Dim Ripeti_ultimo_comando As Boolean = False
        ' True only while the reply being handled answers the "?/" check. Handlers use it to skip
        ' their index step-back, because the check pass has already stepped back once, and to
        ' promote GiaTmnNAK from 1 to 2.
        Dim Salta_prossimo_comando As Boolean = False
        Dim Timeout As Boolean = False
        ' Budget for consecutive command timeouts. Starting from 3, the first timeout drops it to
        ' 2 and the second to 1, each followed by a retry. The third timeout finds it at 1 and
        ' ends the run. Any answered command resets it to 3.
        Dim t As Integer = 3
        ' Stays True until a reply is recorded in the aTAG_Ecc arrays or an exception ends the
        ' loop. At the end it chooses between "OK" and "NON OK".
        Dim Corretto_LBT09 As Boolean = True
        Dim TestoComando As String = ""
        Dim fileExists As Boolean = False
        Dim id_PRN As Integer = 0
        Dim docPath As String = ""
        ' State of the cancel sequence. 0 is idle. 1 is set by a paper-end reply whose fiscal
        ' status has bit 2 set. 2 follows when the next "?/" check answers "00", and makes the
        ' next pass send "+/". 3 is set once "+/" is sent, and a "00" reply to it then ends the
        ' loop with the result "ANNULLATO".
        Dim GiaTmnNAK As Integer = 0
        Dim errLBT As String = ""
        Dim OggiLBT As String = ""
        Dim TempoTXRX As Long = 0
        ' Set when the loop stops so that "+/" is sent after it: this one after a recorded error
        ' with AnnulloSuErrore, the next one after a command timeout with
        ' AnnulloRistampaSuTimeout.
        Dim AnnullaScontrinoErr As Boolean = False
        Dim AnnullaScontrinoTO As Boolean = False
        ' Copy of TimeoutRisposta used only by the handshake wait. A value of zero or below
        ' disables the limit, so that wait then lasts until something else clears WaitRispostaUDP.
        Dim ContaTimeout As Long = TimeoutRisposta

        Dim vTimeOuta As DateTime
        Dim vTimeOutb As DateTime
        Dim TempoRispRS As TimeSpan
        Dim buffer() As Byte
        Dim Risposta As String
        Dim Lunghezza As Integer

        Dim segnala As String

        Dim SerialNumber As String
        Dim reply As String
        Dim devstatus As String
        Dim fiscalstatus As String
        Dim Buffer_tmp As String

        ' Status files go to CartellaLOG when it is set, otherwise to CartellaRicerca, otherwise
        ' to AppPath. The .FMN file written after the loop uses CartellaLOG directly, not this
        ' choice.
        If CartellaLOG.Length > 0 Then
            docPath = CartellaLOG
        ElseIf CartellaRicerca.Length > 0 Then
            docPath = CartellaRicerca
        Else
            docPath = AppPath
        End If

        If OrCompattoVerboso > 0 Then ScriviLog(1, "     Inizio elaborazione file caricato, numero record " + ListBox3.Items.Count.ToString.Trim, "", 2)

        ' The upper bound is evaluated once, at loop entry. The body often applies NumComando -= 1
        ' so that Next lands on the same row again: with NumComando at 4, stepping back to 3 makes
        ' Next return to 4, and that row is sent again.
        For NumComando = 0 To ListBox3.Items.Count - 1
            ' Cancel pass. The index steps back so that sending "+/" does not use up a row, and
            ' the state becomes 3 so that a "00" reply ends the loop.
            If GiaTmnNAK = 2 Then
                NumComando -= 1
                ComandoDaInviare = PrimoCarattere + "+/"
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/", "", 0)
                GiaTmnNAK = 3
            Else
                If Not Ripeti_ultimo_comando Then
                    ' PrimoCarattere is put in front of every outgoing command, including the
                    ' check and cancel commands built in the other branches.
                    ComandoDaInviare = PrimoCarattere + ListBox3.Items(NumComando).ToString.Trim
                    Salta_prossimo_comando = False
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "Elaboro comando <" + ComandoDaInviare + "> - Riga: " + (NumComando + 1).ToString.Trim, "", 0)
                Else
                    ' Check pass. The step-back keeps the row index where it was. Whether the
                    ' failing row is sent again after a successful check depends on whether its
                    ' handler also stepped back.
                    NumComando -= 1
                    Ripeti_ultimo_comando = False
                    Salta_prossimo_comando = True
                    ComandoDaInviare = PrimoCarattere + "?/"
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Check '?/'", "", 0)
                End If
            End If

            ' Both wait flags start False and are raised only just before each send, so a True
            ' value left over from the previous command cannot hold up the waits.
            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False
            If ComandoDaInviare.Length > 0 Then
                ' A missing trailing slash is added, so text ending in "t" is sent ending in "t/".
                If Not ComandoDaInviare.Substring(ComandoDaInviare.Length - 1, 1) = "/" Then ComandoDaInviare += "/"

                ' TestoComando keeps the text before framing, prefix included. The TAG dispatch
                ' and the aTAG_Ecccom entries below use it, while the framed form read back from
                ' ComandoSF20 is what goes on the wire.
                TestoComando = ComandoDaInviare
                Call CompletaSF20(ComandoDaInviare)
                ComandoDaInviare = ComandoSF20

                ' Characters become bytes through Encoding.Default, so any non-ASCII character
                ' depends on the default encoding of the running runtime.
                buffer = System.Text.Encoding.Default.GetBytes(ComandoDaInviare)

                ' Any exception from the socket or from cutting up the reply lands in the Catch at
                ' the end of the loop body. That Catch logs it, marks the run NON OK and leaves
                ' the loop.
                Try
                    ' Connect sets the default remote endpoint, which lets the Send calls below
                    ' pass only bytes and a length. It is repeated for every command.
                    RXUdpClient.Connect(IPprint, PortaUDP)

                    ' Handshake loop. It has no attempt limit and repeats for as long as the
                    ' answer is NAK or ERR or the wait times out. Any other answer text ends it.
                    Do While True
                        TempoTXRX = 0
                        Timeout = False

                        ' With InviaCAN set to 1, the bCAN byte goes out before every bENQ,
                        ' including each repeat of the handshake.
                        If InviaCAN = 1 Then
                            RXUdpClient.Send(bCAN, 1)
                        End If
                        WaitRispostaUDP = True
                        ' Shared flag: True while the handshake answer is awaited, and set False
                        ' before the command itself goes out.
                        AspettoACKNAK = True
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Test collegamento cassa", "", 0)
                        ' The start time is taken before bENQ is sent, so the send itself counts
                        ' toward the timeout.
                        vTimeOuta = DateTime.Now
                        RXUdpClient.Send(bENQ, 1)
                        ' Busy wait. DoEvents lets the form process its messages between checks.
                        ' Within this method, only the timeout branch clears WaitRispostaUDP.
                        Do While WaitRispostaUDP
                            My.Application.DoEvents()
                            If ContaTimeout > 0 Then
                                vTimeOutb = DateTime.Now
                                TempoRispRS = vTimeOutb.Subtract(vTimeOuta)
                                ' Elapsed milliseconds are built from the TimeSpan parts. For
                                ' example, 1 minute, 2 seconds and 350 ms give 60000 + 2000 + 350
                                ' = 62350.
                                TempoTXRX = ((TempoRispRS.Minutes * 60) * 1000) + (TempoRispRS.Seconds * 1000) + TempoRispRS.Milliseconds
                                ' With a limit of 2000, the wait ends at the first check at or
                                ' past 2000 ms. Both flags are cleared and RispostaUDP is emptied,
                                ' so no earlier text is left to be taken as this answer.
                                If TempoTXRX >= ContaTimeout Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    RispostaUDP = ""
                                    Timeout = True
                                End If
                            End If
                        Loop
                        ' NAK or ERR and a timeout are handled alike: wait 50 ms and repeat the
                        ' handshake. Any other answer text is taken as the printer being ready for
                        ' the command.
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Risposta NAK su invio ENQ", "", 0)
                            Thread.Sleep(50)
                        ElseIf Timeout Then
                            Timeout = False
                            RispostaUDP = ""
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout su invio ENQ", "", 0)
                            Thread.Sleep(50)
                        Else
                            Exit Do
                        End If
                    Loop
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Cassa collegata OK, mando comando", "", 0)
                    ' Command loop. The framed command is resent after 50 ms only on NAK or ERR. A
                    ' timeout leaves this loop with Timeout set and is handled after it.
                    Do While True
                        AspettoACKNAK = False
                        WaitRispostaUDP = True
                        WaitRispostaComandoUDP = True
                        vTimeOuta = DateTime.Now
                        RXUdpClient.Send(buffer, buffer.Length)
                        TempoTXRX = 0
                        Timeout = False
                        ' Because of Or, the wait lasts until both flags are clear. The limit here
                        ' reads TimeoutRisposta directly rather than ContaTimeout; the two held
                        ' the same value when the method started.
                        Do While WaitRispostaUDP Or WaitRispostaComandoUDP
                            My.Application.DoEvents()
                            If TimeoutRisposta > 0 Then
                                vTimeOutb = DateTime.Now
                                TempoRispRS = vTimeOutb.Subtract(vTimeOuta)
                                TempoTXRX = ((TempoRispRS.Minutes * 60) * 1000) + (TempoRispRS.Seconds * 1000) + TempoRispRS.Milliseconds
                                If TempoTXRX >= TimeoutRisposta Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    Timeout = True
                                End If
                            End If
                        Loop
                        ' RispostaUDP is emptied on NAK so its text does not carry over to the
                        ' next attempt. The reply body itself is taken from RispostaComandoUDP
                        ' further down.
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            RispostaUDP = ""
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Risposta NAK su invio comando", "", 0)
                            Thread.Sleep(50)
                        Else
                            Exit Do
                        End If
                    Loop
                    ' A timeout either hands the receipt to the cancel-and-reprint path after the
                    ' loop, when AnnulloRistampaSuTimeout is set, or uses up one unit of t.
                    If Timeout Then
                        Timeout = False
                        If AnnulloRistampaSuTimeout Then
                            AnnullaScontrinoTO = True
                            Exit For
                        Else
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout su invio comando", "", 0)
                            If t > 1 Then
                                t -= 1
                                Thread.Sleep(50)
                                ' With AzioneTimeout at 0 the index steps back and the same row is
                                ' sent again. Any other value lets Continue For move on to the
                                ' next row, and the timed-out row gets no answer.
                                If 0 = AzioneTimeout Then NumComando -= 1
                                Continue For
                            Else
                                ' Third consecutive timeout. StampanteOff is called and the method
                                ' returns at once, so the semaphore, .FMN and response files, the
                                ' cancel handling and the Importa start after the loop are all
                                ' skipped.
                                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout in ricezione risposta a invio Comando", "", 2)
                                StampanteOff()

                                RispostaUDP = ""

                                If Not DemoTecnicoAttiva Then
                                    FileInStampa = False
                                    DataOraImporta = DateTime.Now()
                                    Timer_Check.Interval = 3000 ' lui riabiliterà il nuovo controllo appena finito
                                    Timer_Check.Enabled = True
                                End If
                                Return
                            End If
                        End If
                    End If

                    ' Any answered command restores the timeout budget, so only timeouts in a row
                    ' count toward the three.
                    t = 3

                    ' bACK is sent for every answered command before its reply code is examined,
                    ' including busy and error replies.
                    RXUdpClient.Send(bACK, 1)

                    ' The reply is read by fixed positions. Characters 0-1 are the reply code, 3-4
                    ' the device status, 6-7 the fiscal status, and position 9 onward any payload;
                    ' the characters at 2, 5 and 8 are skipped. For "00 20 0B 123" this gives
                    ' "00", "20", "0B" and "123".
                    segnala = RispostaComandoUDP

                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Ricevuto messaggio :" + segnala, "", 0)

                    Lunghezza = segnala.Length

                    ' A reply under 8 characters cannot hold the three fields, because
                    ' Substring(6, 2) needs 8. A "?/" check is sent next instead. The index is not
                    ' stepped back, so once the check succeeds the loop goes on to the following
                    ' row.
                    If Lunghezza < 8 Then
                        Ripeti_ultimo_comando = True
                        Continue For
                    End If

                    reply = segnala.Substring(0, 2)
                    devstatus = segnala.Substring(3, 2)
                    fiscalstatus = segnala.Substring(6, 2)
                    Risposta = ""
                    SerialNumber = ""
                    Buffer_tmp = ""
                    ' With FileResponse at 1, the TAG_ fields always hold the codes of the latest
                    ' reply, whatever its outcome.
                    If FileResponse = 1 Then
                        TAG_reply = reply
                        TAG_devicestatus = devstatus
                        TAG_fiscalstatus = fiscalstatus
                    End If

                    ' Success. The payload is taken only when the reply is longer than 9
                    ' characters, so a reply of exactly 8 or 9 characters leaves SerialNumber
                    ' empty.
                    If reply = "00" Then
                        Ripeti_ultimo_comando = False
                        SerialNumber = ""
                        If Lunghezza > 9 Then SerialNumber = segnala.Substring(9)
                        ' Buffer_tmp is the whole reply with its STX (Chr(2)) and ETX (Chr(3))
                        ' characters removed. This is the form appended to t09X_buf below.
                        Buffer_tmp = Replace(segnala, Chr(2), "")
                        Buffer_tmp = Replace(Buffer_tmp, Chr(3), "")

                        ' From here on, segnala is reused as monitor text.
                        segnala = "Stampante connessa via UDP"
                        Dim mcStampante As Boolean = False
                        ' StatoNonOK means an earlier reply reported a fault. The message then
                        ' names each condition that has cleared, such as " - Carta OK!" after a
                        ' paper end. It reaches the monitor only in that case and only with
                        ' CheckBox92 checked.
                        If StatoNonOK Then
                            mcStampante = True
                            If FineCarta Then segnala += " - Carta OK!"
                            If SportelloAperto Then segnala += " - Sportello OK!"
                            If DisplayDisconnesso Then segnala += " - Display OK!"
                            If ErroGraveStampante Then segnala += " - Risolto Errore!"
                        End If

                        ' A success clears every fault flag and every Audio counter, so later
                        ' fault replies start again from zero.
                        FineCarta = False
                        SportelloAperto = False
                        ErroreStampante = False
                        ErroGraveStampante = False
                        DisplayDisconnesso = False
                        StatoNonOK = False
                        AudioDisplay = 0
                        AudioErroreGrave = 0
                        AudioFineCarta = 0
                        AudioSportello = 0
                        ' Each enabled status file is removed, since a success means none of those
                        ' faults holds now. A failed delete is swallowed, and the deletes after it
                        ' in the same block are then skipped.
                        Try
                            If FileFineCarta = 1 Then
                                errLBT = docPath & "\Fine_Carta.LOG"
                                fileExists = File.Exists(errLBT)
                                If fileExists Then
                                    File.Delete(errLBT)
                                End If
                            End If
                            If FileSportello = 1 Then
                                errLBT = docPath & "\Sportello_Aperto.LOG"
                                fileExists = File.Exists(errLBT)
                                If fileExists Then
                                    File.Delete(errLBT)
                                End If
                            End If
                            If FileDisplay = 1 Then
                                errLBT = docPath & "\Display_Non_OK.LOG"
                                fileExists = File.Exists(errLBT)
                                If fileExists Then
                                    File.Delete(errLBT)
                                End If
                            End If
                            If FileErroGrave = 1 Then
                                errLBT = docPath & "\Errore_Grave.LOG"
                                fileExists = File.Exists(errLBT)
                                If fileExists Then
                                    File.Delete(errLBT)
                                End If
                            End If
                        Catch ex As Exception
                        End Try

                        If CheckBox92.Checked And mcStampante Then ScriviMonitor(segnala)

                        ' Branches are tried in order and the first match wins, which is why the
                        ' exact "0/1/", "0/2/", "0/3/" and "0/" tests come before the later prefix
                        ' tests. Each branch passes ScriviInTAG a fixed slot number and the
                        ' payload. A TestoComando shorter than 2 characters makes Substring throw,
                        ' and the outer Catch then ends the run.
                        If FileResponse = 1 Or t09Xce Then
                            ' The t/, 0/, 9/ and X/ replies are also appended to t09X_buf when
                            ' t09Xce is set, tagged "<t>", "<0>", "<9>" or "<X>", one line each.
                            If TestoComando.Substring(0, 2) = "t/" Then
                                If FileResponse = 1 Then ScriviInTAG(1, SerialNumber)
                                If t09Xce Then t09X_buf += "<t>" + Buffer_tmp + vbCrLf
                            ElseIf TestoComando.Length = 4 And TestoComando = "0/1/" Then
                                If FileResponse = 1 Then ScriviInTAG(2, SerialNumber)
                            ElseIf TestoComando.Length = 4 And TestoComando = "0/2/" Then
                                If FileResponse = 1 Then ScriviInTAG(15, SerialNumber)
                            ElseIf TestoComando.Length = 7 AndAlso TestoComando.Substring(0, 4) = "0/2/" Then
                                If TestoComando.Substring(0, 4) = "0/2/" Then If FileResponse = 1 Then ScriviInTAG(16, SerialNumber)
                            ElseIf TestoComando.Length = 4 And TestoComando = "0/3/" Then
                                If FileResponse = 1 Then ScriviInTAG(17, SerialNumber)
                            ElseIf TestoComando.Length = 2 And TestoComando = "0/" Then
                                If FileResponse = 1 Then ScriviInTAG(3, SerialNumber)
                                If t09Xce Then t09X_buf += "<0>" + Buffer_tmp + vbCrLf
                            ElseIf TestoComando.Substring(0, 2) = "9/" Then
                                If FileResponse = 1 Then ScriviInTAG(4, SerialNumber)
                                If t09Xce Then t09X_buf += "<9>" + Buffer_tmp + vbCrLf
                            ElseIf TestoComando.Substring(0, 2) = "X/" Then
                                If FileResponse = 1 Then ScriviInTAG(5, SerialNumber)
                                If t09Xce Then t09X_buf += "<X>" + Buffer_tmp + vbCrLf
                            ElseIf TestoComando.Substring(0, 2) = "i/" Then
                                If FileResponse = 1 Then ScriviInTAG(6, SerialNumber)
                            ElseIf TestoComando.Substring(0, 2) = ",/" Then
                                ' For ",/" only the two characters after it matter. ",/10/..."
                                ' writes slot 7 and ",/18/..." writes slot 18. Any other pair, or
                                ' a text under 4 characters, writes nothing.
                                If FileResponse = 1 Then
                                    If TestoComando.Length >= 4 Then
                                        If TestoComando.Substring(2, 2) = "10" Then
                                            ScriviInTAG(7, SerialNumber)
                                        ElseIf TestoComando.Substring(2, 2) = "18" Then
                                            ScriviInTAG(18, SerialNumber)
                                        End If
                                    End If
                                End If
                            ElseIf TestoComando.Substring(0, 2) = "e/" Then
                                If FileResponse = 1 Then ScriviInTAG(19, SerialNumber)
                            ElseIf TestoComando.Substring(0, 2) = "a/" Then
                                If FileResponse = 1 Then ScriviInTAG(8, SerialNumber)
                            ElseIf TestoComando.Substring(0, 2) = "v/" Then
                                If FileResponse = 1 Then ScriviInTAG(9, SerialNumber)
                            ElseIf TestoComando.Substring(0, 2) = "d/" Then
                                ' d/, :/ and {/ follow one rule: the field between the command's
                                ' first and second slash is stored trimmed before ScriviInTAG
                                ' runs. For "d/3/1/" that field is "3". For a bare "d/" no slash
                                ' follows, so an empty string is stored.
                                If FileResponse = 1 Then
                                    Dim risto As String = TestoComando.Substring(2)
                                    id_PRN = risto.IndexOf("/")
                                    If id_PRN = -1 Then
                                        TAG_CMD_d_DPTnumero = ""
                                    Else
                                        TAG_CMD_d_DPTnumero = risto.Substring(0, id_PRN).Trim
                                    End If
                                    ScriviInTAG(10, SerialNumber)
                                End If
                            ElseIf TestoComando.Substring(0, 2) = ":/" Then
                                If FileResponse = 1 Then
                                    Dim risto As String = TestoComando.Substring(2)
                                    id_PRN = risto.IndexOf("/")
                                    If id_PRN = -1 Then
                                        TAG_CMD_2PUNTI_DPTnumero = ""
                                    Else
                                        TAG_CMD_2PUNTI_DPTnumero = risto.Substring(0, id_PRN).Trim
                                    End If
                                    ScriviInTAG(11, SerialNumber)
                                End If
                            ElseIf TestoComando.Substring(0, 2) = "{/" Then
                                If FileResponse = 1 Then
                                    Dim risto As String = TestoComando.Substring(2)
                                    id_PRN = risto.IndexOf("/")
                                    If id_PRN = -1 Then
                                        TAG_CMD_GRAFFA_numero = ""
                                    Else
                                        TAG_CMD_GRAFFA_numero = risto.Substring(0, id_PRN).Trim
                                    End If
                                    ScriviInTAG(12, SerialNumber)
                                End If
                            ElseIf TestoComando.Substring(0, 2) = "z/" Then
                                ' z/ looks at the fourth slash-separated field. "z/A/B/2/" is cut
                                ' to "B/2/", then "2/", then "2", which gives slot 13. "3" gives
                                ' slot 14. Any other value, or too few slashes, writes nothing.
                                If FileResponse = 1 Then
                                    Dim CMD_z_numero As Integer = 0
                                    Dim risto As String = TestoComando.Substring(2)
                                    id_PRN = risto.IndexOf("/")
                                    If id_PRN > -1 Then
                                        risto = risto.Substring(id_PRN + 1)
                                        id_PRN = risto.IndexOf("/")
                                        If id_PRN > -1 Then
                                            risto = risto.Substring(id_PRN + 1)
                                            id_PRN = risto.IndexOf("/")
                                            If id_PRN > -1 Then
                                                risto = risto.Substring(0, id_PRN).Trim
                                                If risto = "2" Then
                                                    CMD_z_numero = 2
                                                ElseIf risto = "3" Then
                                                    CMD_z_numero = 3
                                                End If
                                            End If
                                        End If
                                    End If
                                    If CMD_z_numero = 2 Then
                                        ScriviInTAG(13, SerialNumber)
                                    ElseIf CMD_z_numero = 3 Then
                                        ScriviInTAG(14, SerialNumber)
                                    End If
                                End If
                            End If
                        End If
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : OK", "", 0)
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                        ' A "00" to the "?/" check while GiaTmnNAK is 1 arms the cancel, so the
                        ' next pass sends "+/" instead of a row.
                        If Salta_prossimo_comando And GiaTmnNAK = 1 Then
                            GiaTmnNAK = 2
                        End If

                        ' GiaTmnNAK at 3 here means this "00" answered "+/". The receipt is
                        ' cancelled and no further rows are sent.
                        If GiaTmnNAK = 3 Then
                            Exit For
                        End If

                    Else
                        ' The branches below read PostAction and PostActionError after this call.
                        ' The named reply codes are tested first, and only the final Else goes by
                        ' PostAction.
                        DammiPostaction(reply)

                        ' Busy reply. Status files are removed and the code waits 50 ms. A row
                        ' reply then sends the same row again, while a check reply sends the check
                        ' again.
                        If reply = "1A" Then
                            Try
                                If FileFineCarta = 1 Then
                                    errLBT = docPath & "\Fine_Carta.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileSportello = 1 Then
                                    errLBT = docPath & "\Sportello_Aperto.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileDisplay = 1 Then
                                    errLBT = docPath & "\Display_Non_OK.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileErroGrave = 1 Then
                                    errLBT = docPath & "\Errore_Grave.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : STAMPANTE BUSY", "", 0)
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                            Thread.Sleep(50)
                            If Salta_prossimo_comando Then
                                Ripeti_ultimo_comando = True
                            Else
                                NumComando -= 1
                                Ripeti_ultimo_comando = False
                            End If
                        ElseIf reply = "78" Or reply = "70" Or reply = "A7" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : PERIODO INATTIVO", "", 0)
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                            FineCarta = False
                            SportelloAperto = False
                            ErroGraveStampante = False
                            DisplayDisconnesso = False
                            StatoNonOK = False
                            ' The monitor line is skipped when the ListBox4 item at index
                            ' ListBox1.Items.Count - 1 already holds this text, so repeated
                            ' replies do not add the same line each time. The later fault branches
                            ' use the same guard.
                            If CheckBox92.Checked Then
                                Dim GiaScritto As Boolean = False
                                If ListBox1.Items.Count > 0 Then
                                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa UDP - PERIODO INATTIVO!" Then GiaScritto = True
                                End If
                                If Not GiaScritto Then ScriviMonitor("Stampante connessa UDP - PERIODO INATTIVO!")
                            End If
                            Thread.Sleep(500)
                            Ripeti_ultimo_comando = True
                            If Not Salta_prossimo_comando Then NumComando -= 1

                            '****** carta finita
                        ElseIf reply = cPaperEnd Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : CARTA FINITA", "", 0)
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: SI, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                            FineCarta = True
                            SportelloAperto = False
                            ErroGraveStampante = False
                            DisplayDisconnesso = False
                            StatoNonOK = True

                            If FileFineCarta = 1 Then
                                errLBT = docPath & "\Fine_Carta.LOG"
                                fileExists = File.Exists(errLBT)
                                ' The file is written only when absent, so it keeps the time of
                                ' the first paper-end reply until a success or another fault
                                ' deletes it.
                                If Not fileExists Then
                                    Try
                                        ' The timestamp reads day/month/year hour:minute:second,
                                        ' with two-digit padding on every part but the year, so
                                        ' day 5 appears as "05".
                                        OggiLBT = DateTime.Now().Day.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Month.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Year.ToString.Trim + " " + DateTime.Now().Hour.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Minute.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Second.ToString.Trim.PadLeft(2, "0"c)
                                        Using sw2 As New StreamWriter(errLBT)
                                            sw2.WriteLine(OggiLBT + " - FINE CARTA")
                                            sw2.Close()
                                        End Using
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            Try
                                If FileSportello = 1 Then
                                    errLBT = docPath & "\Sportello_Aperto.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileDisplay = 1 Then
                                    errLBT = docPath & "\Display_Non_OK.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileErroGrave = 1 Then
                                    errLBT = docPath & "\Errore_Grave.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            If CheckBox92.Checked Then
                                Dim GiaScritto As Boolean = False
                                If ListBox1.Items.Count > 0 Then
                                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa UDP - Fine Carta!" Then GiaScritto = True
                                End If
                                If Not GiaScritto Then ScriviMonitor("Stampante connessa UDP - Fine Carta!")
                            End If

                            ' Every paper-end reply resets the cancel state, and only the bit test
                            ' below can set it back to 1.
                            GiaTmnNAK = 0
                            If FineCartaAnnullo = 1 Then
                                Dim ris As Integer = 0
                                ' fiscalstatus must be two hex digits; any other text raises an
                                ' exception, and the outer Catch then ends the run as "NON OK".
                                ' The subtractions strip bits 7 down to 3, so the test below reads
                                ' bit 2 alone. Example: "2C" is 44, minus 32 and 8 leaves 4, which
                                ' arms the cancel; "0B" is 11, minus 8 leaves 3, which does not.
                                ris = Convert.ToInt32(fiscalstatus, 16)
                                If ris >= 128 Then ris -= 128
                                If ris >= 64 Then ris -= 64
                                If ris >= 32 Then ris -= 32
                                If ris >= 16 Then ris -= 16
                                If ris >= 8 Then ris -= 8
                                If ris >= 4 Then
                                    GiaTmnNAK = 1
                                End If
                            End If

                            Thread.Sleep(50)
                            Ripeti_ultimo_comando = True
                            If Not Salta_prossimo_comando Then NumComando -= 1

                        ElseIf reply = cSpoOpen Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : SPORTELLO APERTO", "", 0)
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: APERTO, Display: CONNESSO, Errore grave: NO", "", 0)
                            SportelloAperto = True
                            FineCarta = False
                            ErroGraveStampante = False
                            DisplayDisconnesso = False
                            StatoNonOK = True

                            If FileSportello = 1 Then
                                errLBT = docPath & "\Sportello_Aperto.LOG"
                                fileExists = File.Exists(errLBT)
                                If Not fileExists Then
                                    Try
                                        OggiLBT = DateTime.Now().Day.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Month.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Year.ToString.Trim + " " + DateTime.Now().Hour.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Minute.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Second.ToString.Trim.PadLeft(2, "0"c)
                                        Using sw2 As New StreamWriter(errLBT)
                                            sw2.WriteLine(OggiLBT + " - SPORTELLO APERTO")
                                            sw2.Close()
                                        End Using
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            Try
                                If FileFineCarta = 1 Then
                                    errLBT = docPath & "\Fine_Carta.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileDisplay = 1 Then
                                    errLBT = docPath & "\Display_Non_OK.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileErroGrave = 1 Then
                                    errLBT = docPath & "\Errore_Grave.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            If CheckBox92.Checked Then
                                Dim GiaScritto As Boolean = False
                                If ListBox1.Items.Count > 0 Then
                                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa UDP - Sportello Stampante aperto!" Then GiaScritto = True
                                End If
                                If Not GiaScritto Then ScriviMonitor("Stampante connessa UDP - Sportello Stampante aperto!")
                            End If

                            Thread.Sleep(50)
                            Ripeti_ultimo_comando = True
                            If Not Salta_prossimo_comando Then NumComando -= 1

                        ElseIf reply = cDispNok Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : DISPLAY NON CONNESSO", "", 0)
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: DISCONNESSO, Errore grave: NO", "", 0)
                            DisplayDisconnesso = True
                            FineCarta = False
                            SportelloAperto = False
                            ErroGraveStampante = False
                            StatoNonOK = True
                            If FileDisplay = 1 Then
                                errLBT = docPath & "\Display_Non_OK.LOG"
                                fileExists = File.Exists(errLBT)
                                If Not fileExists Then
                                    Try
                                        OggiLBT = DateTime.Now().Day.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Month.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Year.ToString.Trim + " " + DateTime.Now().Hour.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Minute.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Second.ToString.Trim.PadLeft(2, "0"c)
                                        Using sw2 As New StreamWriter(errLBT)
                                            sw2.WriteLine(OggiLBT + " - DISPLAY DISCONNESSO")
                                            sw2.Close()
                                        End Using
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            Try
                                If FileFineCarta = 1 Then
                                    errLBT = docPath & "\Fine_Carta.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileSportello = 1 Then
                                    errLBT = docPath & "\Sportello_Aperto.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileErroGrave = 1 Then
                                    errLBT = docPath & "\Errore_Grave.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            If CheckBox92.Checked Then
                                Dim GiaScritto As Boolean = False
                                If ListBox1.Items.Count > 0 Then
                                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa UDP - Display disconnesso!" Then GiaScritto = True
                                End If
                                If Not GiaScritto Then ScriviMonitor("Stampante connessa UDP - Display disconnesso!")
                            End If

                            Thread.Sleep(50)
                            Ripeti_ultimo_comando = True
                            If Not Salta_prossimo_comando Then NumComando -= 1

                        ElseIf (reply = "2A" Or reply = "2B" Or reply = "2D" Or reply = "2E" Or reply = "2F" Or reply = "30" Or reply = "31" Or reply = "32" Or reply = "3C" Or
                                reply = "57" Or reply = "58" Or reply = "59" Or reply = "5A") Then

                            ' Grave errors always end the loop at the Exit For below without
                            ' sending "+/", so none of the remaining rows are sent.
                            ErroGraveStampante = True
                            FineCarta = False
                            SportelloAperto = False
                            DisplayDisconnesso = False
                            StatoNonOK = True

                            ' The description, the log lines and Errore_Grave.LOG are produced
                            ' only when FileErroGrave is 1. Otherwise only the flags, the other
                            ' status files and the monitor change.
                            If FileErroGrave = 1 Then

                                ' The reply code is hexadecimal and the message shows it in
                                ' decimal: "3C" is 3 x 16 + 12 = 60, hence "Codice Errore 60".
                                If reply = "2A" Then
                                    Risposta = "Codice Errore 42: Tastiera scollegata"
                                ElseIf reply = "2B" Then
                                    Risposta = "Codice Errore 43: Problema Batteria Tampone"
                                ElseIf reply = "2D" Then
                                    Risposta = "Codice Errore 45: Errore Taglierina"
                                ElseIf reply = "2E" Then
                                    Risposta = "Codice Errore 46: Stampante scollegata"
                                ElseIf reply = "2F" Then
                                    Risposta = "Codice Errore 47: Stampante surriscaldata"
                                ElseIf reply = "30" Then
                                    Risposta = "Codice Errore 48: Memoria Fiscale scollegata"
                                ElseIf reply = "31" Then
                                    Risposta = "Codice Errore 49: Errore Fatale"
                                ElseIf reply = "32" Then
                                    Risposta = "Codice Errore 50: Jumper inseriti"
                                ElseIf reply = "3C" Then
                                    Risposta = "Codice Errore 60: Memoria Fiscale esaurita"
                                ElseIf reply = "57" Then
                                    Risposta = "Codice Errore 87: SD piena"
                                ElseIf reply = "58" Then
                                    Risposta = "Codice Errore 88: SD vecchia"
                                ElseIf reply = "59" Then
                                    Risposta = "Codice Errore 89: SD oltre i limiti"
                                ElseIf reply = "5A" Then
                                    Risposta = "Codice Errore 90: Fiscal COMM problem"
                                End If

                                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : " + Risposta, "", 0)
                                If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: SI", "", 0)

                                errLBT = docPath & "\Errore_Grave.LOG"
                                fileExists = File.Exists(errLBT)
                                ' As with the other status files, the first error's time and text
                                ' are kept for as long as the file exists.
                                If Not fileExists Then
                                    Try
                                        OggiLBT = DateTime.Now().Day.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Month.ToString.Trim.PadLeft(2, "0"c) + "/" + DateTime.Now().Year.ToString.Trim + " " + DateTime.Now().Hour.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Minute.ToString.Trim.PadLeft(2, "0"c) + ":" + DateTime.Now().Second.ToString.Trim.PadLeft(2, "0"c)
                                        Using sw2 As New StreamWriter(errLBT)
                                            sw2.WriteLine(OggiLBT + " - " + Risposta)
                                            sw2.Close()
                                        End Using
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            Try
                                If FileFineCarta = 1 Then
                                    errLBT = docPath & "\Fine_Carta.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileSportello = 1 Then
                                    errLBT = docPath & "\Sportello_Aperto.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                                If FileDisplay = 1 Then
                                    errLBT = docPath & "\Display_Non_OK.LOG"
                                    fileExists = File.Exists(errLBT)
                                    If fileExists Then
                                        File.Delete(errLBT)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            If CheckBox92.Checked Then
                                Dim GiaScritto As Boolean = False
                                If ListBox1.Items.Count > 0 Then
                                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa UDP - Errore grave, richiesto intervento tecnico." Then GiaScritto = True
                                End If
                                If Not GiaScritto Then ScriviMonitor("Stampante connessa UDP - Errore grave, richiesto intervento tecnico.")
                            End If

                            ' With FileResponse at 1, the row is recorded in the parallel aTAG_Ecc
                            ' arrays at TAG_Ecc_pnt, and the pointer then advances. The row number
                            ' is stored 1-based, so index 4 is stored as row 5. The PostAction 9,
                            ' 2 and 3 branches build the same record.
                            Ripeti_ultimo_comando = False
                            If FileResponse = 1 Then
                                Corretto_LBT09 = False
                                aTAG_Ecc(TAG_Ecc_pnt) = 1
                                aTAG_Eccnumriga(TAG_Ecc_pnt) = NumComando + 1
                                aTAG_Ecccom(TAG_Ecc_pnt) = TestoComando
                                aTAG_Eccreply(TAG_Ecc_pnt) = reply
                                aTAG_Eccdevstatus(TAG_Ecc_pnt) = devstatus
                                aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = fiscalstatus
                                aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                TAG_Ecc_pnt += 1
                            End If
                            Exit For

                        Else
                            ' Codes not named above follow PostAction, for a row reply. 9 records
                            ' the row and stops. 1 and 5 send the same row again at once. 2
                            ' records the row and moves on. 3 records it, sends a check, then
                            ' moves on. 4 waits, sends a check, then sends the row again. Any
                            ' other value moves on with nothing recorded.
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : " + PostActionError + " - Post Action: " + PostAction.ToString.Trim, "", 0)
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                            If PostAction = 9 Then
                                Ripeti_ultimo_comando = False
                                If FileResponse = 1 Then
                                    Corretto_LBT09 = False
                                    aTAG_Ecc(TAG_Ecc_pnt) = 1
                                    aTAG_Eccnumriga(TAG_Ecc_pnt) = NumComando + 1
                                    aTAG_Ecccom(TAG_Ecc_pnt) = TestoComando
                                    aTAG_Eccreply(TAG_Ecc_pnt) = reply
                                    aTAG_Eccdevstatus(TAG_Ecc_pnt) = devstatus
                                    aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = fiscalstatus
                                    aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                    aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                    TAG_Ecc_pnt += 1
                                End If
                                Exit For
                            End If

                            If PostAction = 1 Then
                                NumComando -= 1
                                Ripeti_ultimo_comando = False
                            ElseIf PostAction = 2 Then
                                If FileResponse = 1 Then
                                    Corretto_LBT09 = False
                                    aTAG_Ecc(TAG_Ecc_pnt) = 1
                                    aTAG_Eccnumriga(TAG_Ecc_pnt) = NumComando + 1
                                    aTAG_Ecccom(TAG_Ecc_pnt) = TestoComando
                                    aTAG_Eccreply(TAG_Ecc_pnt) = reply
                                    aTAG_Eccdevstatus(TAG_Ecc_pnt) = devstatus
                                    aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = fiscalstatus
                                    aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                    aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                    TAG_Ecc_pnt += 1
                                End If
                                Ripeti_ultimo_comando = False
                                ' With AnnulloSuErrore, 2 and 3 stop the loop instead of moving
                                ' on. AnnullaScontrinoErr then makes the closing steps send "+/"
                                ' through InviaUnoUDP and report "ANNULLATO".
                                If AnnulloSuErrore Then
                                    AnnullaScontrinoErr = True
                                    Exit For
                                End If
                            ElseIf PostAction = 3 Then
                                If FileResponse = 1 Then
                                    Corretto_LBT09 = False
                                    aTAG_Ecc(TAG_Ecc_pnt) = 1
                                    aTAG_Eccnumriga(TAG_Ecc_pnt) = NumComando + 1
                                    aTAG_Ecccom(TAG_Ecc_pnt) = TestoComando
                                    aTAG_Eccreply(TAG_Ecc_pnt) = reply
                                    aTAG_Eccdevstatus(TAG_Ecc_pnt) = devstatus
                                    aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = fiscalstatus
                                    aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                    aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                    TAG_Ecc_pnt += 1
                                End If
                                Thread.Sleep(50)
                                Ripeti_ultimo_comando = True
                                If AnnulloSuErrore Then
                                    AnnullaScontrinoErr = True
                                    Exit For
                                End If
                            ElseIf PostAction = 4 Then
                                Thread.Sleep(50)
                                If Not Salta_prossimo_comando Then NumComando -= 1
                                Ripeti_ultimo_comando = True
                            ElseIf PostAction = 5 Then
                                NumComando -= 1
                                Ripeti_ultimo_comando = False
                            End If

                        End If
                    End If

                Catch ex As Exception
                    ' Any exception, including a Substring on a short reply or command text, ends
                    ' the run here. The closing steps still run, and they report NON OK unless a
                    ' cancel flag was set.
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Errore in invio/ricezione comando: " + ex.Message, "", 2)
                    Corretto_LBT09 = False
                    Exit For
                End Try
            End If
        Next

        ' The closing steps run alike after any Exit For and after the last row.
        If FileSemaforo = 1 Then ScriviSemaforo()
        If t09Xce And t09X_buf.Length > 0 Then
            ' The name is Matricola followed by the year and the two-digit month and day; month 3
            ' becomes "03". The file sits under CartellaLOG and is overwritten each time, since
            ' append is False.
            Dim strZR As String = CartellaLOG & "\" & Matricola & Date.Now.Year.ToString.Trim & Date.Now.Month.ToString.Trim.PadLeft(2, "0"c) & Date.Now.Day.ToString.Trim.PadLeft(2, "0"c) & ".FMN"
            Try
                Using sw As New StreamWriter(strZR, False)
                    sw.Write(t09X_buf)
                    sw.Flush()
                    sw.Close()
                End Using
            Catch ex As Exception
            End Try
        End If

        ' Result precedence: a completed paper-end cancel, or an error or timeout cancel, gives
        ' "ANNULLATO" even when errors were recorded. Otherwise Corretto_LBT09 picks "OK" or "NON
        ' OK". The result is set before the "+/" of the error and timeout cases is sent, so it
        ' does not depend on that send.
        If FileResponse = 1 Then
            If GiaTmnNAK = 3 Then
                TAG_esito = "ANNULLATO"
            ElseIf AnnullaScontrinoErr Or AnnullaScontrinoTO Then
                TAG_esito = "ANNULLATO"
            Else
                TAG_esito = "OK"
                If Not Corretto_LBT09 Then
                    TAG_esito = "NON OK"
                End If
            End If

            Call ScriviResponse()
        End If

        ' When the in-loop cancel completed, BufferTemp is written to PathImportaAnnullato with no
        ' further command. A write failure is swallowed.
        If GiaTmnNAK = 3 Then
            Try
                Using sw As New StreamWriter(PathImportaAnnullato, False)
                    sw.Write(BufferTemp)
                    sw.Flush()
                    sw.Close()
                End Using
            Catch ex As Exception
            End Try
        Else
            ' After an error cancel, the return value of InviaUnoUDP is not checked and nothing is
            ' written to PathImportaAnnullato.
            If AnnullaScontrinoErr Then
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Errore comando SF20", "", 0)
                Dim ret As Boolean = InviaUnoUDP("+/")
            ElseIf AnnullaScontrinoTO Then
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Timeout su risposta a comando SF20", "", 0)
                ' After a timeout cancel, BufferTemp is written to PathImportaAnnullato only when
                ' InviaUnoUDP returns True and RitornaCom starts with "00". The log line calls
                ' this step a reprint.
                Dim ret As Boolean = InviaUnoUDP("+/")
                If ret Then

                    Dim esitoset As String = RitornaCom.Substring(0, 2)
                    If esitoset = "00" Then
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Avvio ristampa dello scontrino dopo il Timeout su risposta a comando SF20", "", 0)
                        Try
                            Using sw As New StreamWriter(PathImportaAnnullato, False)
                                sw.Write(BufferTemp)
                                sw.Flush()
                                sw.Close()
                            End Using
                        Catch ex As Exception
                        End Try

                    End If
                End If
            End If
        End If

        If OrCompattoVerboso > 0 Then ScriviLog(1, "Fine Elaborazione File " + NomeFileInStampa, "", 2)
        ' With DemoTecnicoAttiva off, FileInStampa is cleared and DataOraImporta is stamped before
        ' Timer_Check is re-armed for 3000 ms.
        If Not DemoTecnicoAttiva Then
            FileInStampa = False
            DataOraImporta = DateTime.Now()
            ' ImportaAttivo is set before RunWorkerAsync, and the start is skipped while it is
            ' already True. The worker is therefore started only when the flag shows it idle.
            If StatoServer = 1 And Not ImportaAttivo Then
                lChiudiImporta = False
                Importabusy = False
                ImportaAttivo = True

                Importa.WorkerReportsProgress = True
                Importa.WorkerSupportsCancellation = True
                Importa.RunWorkerAsync()
            End If
            Timer_Check.Interval = 3000 ' lui riabiliterà il nuovo controllo appena finito
            Timer_Check.Enabled = True
        End If

    End Sub

End Class
