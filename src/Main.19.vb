' Sends each row listed in ListBox3 as a command to a fiscal printer over the open TCP stream,
' waits for each framed reply and acts on its reply code. The loop index is stepped back to resend
' a row. InUnCommento, In_Ristampa and stato make a later pass send a '?/' check or a '+/' cancel
' instead of a row. Printer conditions are copied into shared flags, marker .LOG files, the
' monitor window and, when FileResponse is 1, the TAG fields and exception arrays. The run ends
' either by writing the outcome files and restarting the import worker and Timer_Check, or by
' closing the connection.
Imports System.IO
Imports System.Threading
Partial Public Class Main
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Needs netstream to be open already, or ApriTCPIP able to open it, and ListBox3 filled with
    ''' the command rows. The method ends in one of three ways. The normal way goes through FineLoop
    ''' to the shared tail that writes the outcome files and restarts Timer_Check. The early way
    ''' returns when the timeout retries run out. The error way goes through PuntoErrore, which
    ''' drops the connection. The row index x is changed inside the loop body on purpose:
    ''' decrementing it before Next makes the same row run again on the next pass.
    ''' </summary>
    Private Sub InviaComandiTCP_DCR()
        ' When True, the next pass sends the '?/' check instead of a row. Replies that leave the
        ' printer waiting (busy, inactive, paper end, door, display) set it, so the loop keeps
        ' polling until a '00' reply clears it.
        Dim InUnCommento As Boolean = False
        Dim AnnullaPerErrore As Boolean
        Dim AnnullaPerTimeout As Boolean
        ' Cleared when a reply is recorded as an exception or an exception is caught while talking
        ' to the printer. It turns an otherwise successful run into 'NON OK' in the response.
        Dim ScontrinoOk As Boolean = True
        Dim Com As String = ""
        Dim ComTCP As String = ""
        Dim CarDataAnnullo As Integer = 0
        Dim DataOraLog As String = ""
        Dim PathRichiesta As String = ""
        Dim SonoPresentiRichAzione As Boolean = False

        Dim In_Ristampa As Boolean = False
        Dim myWriter As BinaryWriter = Nothing
        Dim myReader As BinaryReader = Nothing
        ' A VB array bound is the last index, so this buffer holds 1025 bytes. Each Read fills it
        ' from offset 0, and only the first rByte bytes are decoded.
        Dim Rx(1024) As Byte
        Dim rByte As Long = 0
        Dim rRx As String = ""
        Dim strRx As String = ""
        Dim strErrore As String
        Dim ComandoAttuale As String = ""
        Dim STX_ETX_ricevuto As Boolean = False
        Dim TimeCounter As Long = 0
        Dim TimeoutMS As Long = 0
        Dim Errore_TimeoutSuInvio As Boolean = False
        ' Retries left after a reply timeout. It is reset to 3 whenever any reply is read, so the
        ' limit counts consecutive timeouts only.
        Dim nr_tentativi_su_timeout As Integer = 3
        Dim Tre As String = ""
        Dim modofinale As String = ""
        Dim Rx_reply As String = ""
        Dim Rx_devices As String = ""
        Dim Rx_fiscal As String = ""
        Dim TCP_answer_myRx As String = ""
        ' Set when the stream wrappers cannot be created or the stream cannot be written. It is
        ' tested after the loop to choose the connection-error path.
        Dim In_ErroreTCP As Boolean = False


        'Gestione Finecarta, sportello etc in finestra di monitor
        Dim ApriFinestraMonitor As Boolean = False

        Dim PathFile As String = ""


        ' Marker files such as Fine_Carta.LOG go to CartellaLOG. If that folder's Length is zero
        ' they go to CartellaRicerca, and if that is also zero they go to AppPath.
        If CartellaLOG.Length > 0 Then
            PathFile = CartellaLOG
        Else
            If CartellaRicerca.Length > 0 Then
                PathFile = CartellaRicerca
            Else
                PathFile = AppPath
            End If
        End If

        ' Both cancel flags start False. Either one later selects the ANNULLATO outcome and sends
        ' '+/' in the closing code.
        AnnullaPerErrore = False
        AnnullaPerTimeout = False

        ' Logging from this method happens only when OrCompattoVerboso is above zero. Every
        ' ScriviLog call here is behind the same test.
        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "     Inizio elaborazione file caricato, numero record " & ListBox3.Items.Count.ToString.Trim, "", 2)
        End If

        ' The connection is opened only if the service is not already marked active. The second
        ' test catches ApriTCPIP leaving ServizioTCPattivo False, and then nothing is sent.
        If ServizioTCPattivo = False Then
            ApriTCPIP()
        End If

        If ServizioTCPattivo = False Then GoTo PuntoErrore

        'Se ha errore di trasmissione TCP non va avanti
        In_ErroreTCP = False

        'imposto il descrittore di stream
        Try
            ' Both wrappers share netstream. Writes and reads go through them, while CanWrite,
            ' CanRead and DataAvailable are asked of netstream directly.
            myWriter = New BinaryWriter(netstream)
            myReader = New BinaryReader(netstream)
        Catch ex1 As Exception
            In_ErroreTCP = True
        End Try

        If In_ErroreTCP Then GoTo PuntoErrore

        ' TimeoutMS is the wait limit for one command. It is put back to TimeoutRisposta after
        ' every receive, so a longer value chosen for one command lasts only for that send.
        TimeoutMS = TimeoutRisposta

        ComTCP = ""
        Dim x As Integer
        Dim Sep As Integer = 0
        Dim NumSubTot As Integer = 0
        'gestione annullo scontrino se il controllo ha superato la soglia
        Dim stato As Integer = 0

        ' The To bound is evaluated once, when the loop starts. Stepping x back by one before Next
        ' repeats the current row; leaving x alone moves on. Passes that send '?/' or '+/' also
        ' step x back, so the injected command does not use up a row.
        For x = 0 To ListBox3.Items.Count - 1
            ' x is stepped back so that Next lands on the same index again. stato moves to 3 at
            ' once, so the cancel is sent only once.
            If stato = 2 Then
                x -= 1
                Com = PrimoCarattere & "+/"
                ComTCP = "+/"

                If OrCompattoVerboso > 0 Then
                    ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/", "", 0)
                End If

                stato = 3
            Else
                If InUnCommento = False Then

                    ' Com carries PrimoCarattere in front and is the text that is sent and later
                    ' matched against replies. ComTCP keeps the bare row text for the firmware
                    ' timeout test below.
                    Com = PrimoCarattere & ListBox3.Items.Item(x).ToString.Trim

                    ComTCP = ListBox3.Items.Item(x).ToString.Trim

                    'Ho elaborato il primo comando
                    In_Ristampa = False
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(9, "Elaboro comando <" & Com & "> - Riga: " & (x + 1).ToString.Trim, "", 0)
                    End If
                Else
                    'In ristampa torna su se stesso
                    x -= 1

                    ' Clearing InUnCommento and setting In_Ristampa tells the reply handlers that
                    ' this send was a check. A waiting reply then repeats the check without
                    ' stepping x back a second time.
                    InUnCommento = False
                    In_Ristampa = True
                    Com = PrimoCarattere & "?/"
                    ComTCP = "?/"

                    If OrCompattoVerboso > 0 Then
                        ScriviLog(9, "     Invio Comando di Check '?/'", "", 0)
                    End If
                End If
            End If

            If Com.Length > 0 Then
                ' A row whose last character is not '/' gets one appended, so rows '0/1' and
                ' '0/1/' produce the same command. ComandoAttuale keeps this form, taken before
                ' CompletaSF20 runs, for retries, reply matching and exception records.
                If Com.Substring(Com.Length - 1, 1) <> "/" Then
                    Com = Com & "/"
                End If
                ComandoAttuale = Com

                If ModelloNewFW Then
                    If ComTCP.Length > 1 Then
                        ' For a "5/n/..." row, n is the number before the next "/". aPOS is read
                        ' from zero, so "5/3/..." checks aPOS(2). A flagged entry raises the
                        ' timeout for this one command to 130000 ms (130 s). This parse runs
                        ' outside the Try below; a row without a number there keeps the timeout.
                        If ComTCP.Substring(0, 2) = "5/" Then
                            ComTCP = ComTCP.Substring(2)
                            Sep = ComTCP.IndexOf("/")
                            If Sep = -1 Then Sep = ComTCP.Length
                            If Sep > 0 AndAlso Integer.TryParse(ComTCP.Substring(0, Sep), NumSubTot) AndAlso NumSubTot > 0 Then
                                If aPOS(NumSubTot - 1) = 1 Then
                                    TimeoutMS = 130000
                                End If
                            End If
                        End If
                    End If
                End If
                ' CompletaSF20 takes the normalised command and leaves the text to send in
                ' ComandoSF20. Com is replaced with that value, and only this completed form goes
                ' on the wire.
                CompletaSF20(Com)
                Com = ComandoSF20

                ' These are reset for each send so that a timeout, error or complete frame left
                ' over from the previous attempt cannot end this receive loop early.
                Errore_TimeoutSuInvio = False
                TimeCounter = 0
                In_ErroreTCP = False
                STX_ETX_ricevuto = False
                ' The receive buffers are reset for every send, including resends of the same
                ' row. The retry count is reset only when a reply arrives.
                rRx = ""
                strRx = ""
                ' Any exception during send, receive or parsing is logged and marks the receipt
                ' as not OK, and the loop continues with the next row.
                Try
                    ' If the stream cannot be written, In_ErroreTCP is set and the receive step is
                    ' skipped. The loop then goes on to its next pass, which clears the flag again
                    ' before sending.
                    If netstream.CanWrite Then
                        If OrCompattoVerboso > 0 Then
                            ScriviLog(9, "     Cassa collegata OK, mando comando", "", 0)
                        End If
                        ' Encoding.Default turns the command into bytes using the system's default
                        ' code page. Replies are decoded with the same encoding further down.
                        Dim sendBytes As [Byte]() = System.Text.Encoding.Default.GetBytes(Com)
                        myWriter.Write(sendBytes, 0, sendBytes.Length)
                    Else
                        In_ErroreTCP = True
                    End If
                    If Not In_ErroreTCP Then

                        If netstream.CanRead Then
                            ' Polls every 10 ms until a frame ending in ETX has been collected or
                            ' TimeCounter reaches TimeoutMS. TimeCounter counts only the sleeps:
                            ' with TimeoutMS 5000 the loop gives up after 500 passes, and time
                            ' spent reading adds to the real wait.
                            While Not Errore_TimeoutSuInvio And Not STX_ETX_ricevuto

                                'faccio un ciclo di 10 millisec
                                If netstream.DataAvailable Then
                                    ' Read returns how many bytes arrived, up to the buffer size.
                                    ' A return of 0 means the other side closed the stream, which
                                    ' is handled as a connection error. Data is appended to strRx,
                                    ' so a reply split over several reads is joined before the ETX
                                    ' test.
                                    rByte = myReader.Read(Rx, 0, Rx.Length)
                                    If rByte = 0 Then
                                        GoTo PuntoErrore
                                    End If
                                    strRx = strRx & System.Text.Encoding.Default.GetString(Rx, 0, CType(rByte, Integer))
                                    rRx = strRx
                                    ' Once ETX is seen, everything up to and including the first
                                    ' STX is dropped and the last three characters are cut off,
                                    ' leaving the reply body in rRx. Example: STX + '00/00/00/ABC'
                                    ' + two characters + ETX becomes '00/00/00/ABC'. If no STX was
                                    ' read, only the trailing three characters are removed.
                                    If rRx.Contains(ChrW(&H3)) Then
                                        'trovato ETX, quindi elimino caratteri iniziali
                                        Sep = rRx.IndexOf(ChrW(&H2))
                                        If Sep > -1 Then
                                            rRx = rRx.Substring(Sep + 1)
                                        End If
                                        rRx = rRx.Substring(0, rRx.Length - 3)
                                        STX_ETX_ricevuto = True
                                    End If
                                End If
                                System.Threading.Thread.Sleep(10)
                                TimeCounter += 10

                                'verifico timeout
                                If TimeCounter >= TimeoutMS Then
                                    Errore_TimeoutSuInvio = True
                                End If
                            End While

                            ' Restored right after each receive, so a 130000 ms limit applies only
                            ' to the send it was set for. A resent '5/' row passes through the
                            ' firmware test again and sets it again.
                            TimeoutMS = TimeoutRisposta

                            ' A timeout has three outcomes. With AnnulloRistampaSuTimeout set, the
                            ' receipt is abandoned at once and cancelled in the closing code.
                            ' Otherwise the command is retried while retries remain. When none
                            ' remain, the printer is switched off and the method returns.
                            If Errore_TimeoutSuInvio Then
                                If AnnulloRistampaSuTimeout = True Then
                                    AnnullaPerTimeout = True
                                    'chiudo la stampa e segnalo
                                    GoTo Stampa_Annullata_per_timeout
                                End If
                                If OrCompattoVerboso > 0 Then
                                    ScriviLog(9, "     Timeout su invio comando", "", 0)
                                End If
                                If nr_tentativi_su_timeout > 0 Then
                                    nr_tentativi_su_timeout -= 1
                                    Com = ComandoAttuale
                                    Errore_TimeoutSuInvio = False
                                    TimeCounter = 0
                                    In_ErroreTCP = False
                                    ' With AzioneTimeout 0 the same row is sent again. Any other
                                    ' value leaves x alone, so the timed-out row is skipped and
                                    ' the next row is sent. Example: with AzioneTimeout 0, a row
                                    ' that never gets an answer is sent four times, and the fourth
                                    ' timeout takes the give-up branch.
                                    If AzioneTimeout = 0 Then
                                        x -= 1
                                    End If
                                    Thread.Sleep(50)
                                    GoTo prossimo_tentativo
                                Else
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Timeout in ricezione risposta a invio Comando", "", 2)
                                    End If
                                    ' This exit skips the semaphore, the .FMN file, the response
                                    ' file and the cancel handling in the closing code. Outside
                                    ' demo mode it still clears FileInStampa and restarts
                                    ' Timer_Check at 3000 ms, so polling resumes.
                                    StampanteOff()
                                    If Not DemoTecnicoAttiva Then
                                        FileInStampa = False
                                        DataOraImporta = Date.Now()
                                        Timer_Check.Interval = 3000
                                        Timer_Check.Enabled = True
                                    End If
                                    Exit Sub
                                End If
                            End If
                            nr_tentativi_su_timeout = 3
                            If OrCompattoVerboso > 0 Then
                                ScriviLog(9, "     Ricevuto messaggio :" & rRx, "", 0)
                            End If


                            Dim lenTCP As Integer
                            lenTCP = rRx.Length

                            ' A body shorter than 8 characters cannot hold the three two-character
                            ' status fields, so it is treated as inconsistent and the next pass
                            ' sends '?/'. x is not stepped back here, so once the check is
                            ' answered with '00' the loop goes on with the row after this one.
                            If lenTCP < 8 Then
                                'incosistenza
                                InUnCommento = True
                                GoTo prossimo_tentativo
                            End If

                            ' The body is read by fixed positions: reply code at 0-1, device
                            ' status at 3-4, fiscal status at 6-7, and any payload from 9 on into
                            ' Tre. Example: '00/01/20/123' gives Rx_reply '00', Rx_devices '01',
                            ' Rx_fiscal '20' and Tre '123'. An 8- or 9-character body leaves Tre
                            ' empty.
                            Rx_reply = rRx.Substring(0, 2)
                            Rx_devices = rRx.Substring(3, 2)
                            Rx_fiscal = rRx.Substring(6, 2)

                            If FileResponse = 1 Then
                                TAG_reply = Rx_reply
                                TAG_devicestatus = Rx_devices
                                TAG_fiscalstatus = Rx_fiscal
                            End If

                            ' '00' means success. The branch clears every fault flag and audio
                            ' counter, removes the marker files, reports a recovery if a fault was
                            ' pending, stores any payload in the TAG fields, and then advances the
                            ' cancel state machine.
                            If Rx_reply = "00" Then

                                InUnCommento = False

                                Tre = ""
                                If lenTCP > 9 Then Tre = rRx.Substring(9)

                                ' TCP_answer_myRx keeps the whole body, status fields included,
                                ' for the .FMN log lines, with any STX or ETX still left in it
                                ' removed.
                                TCP_answer_myRx = Replace(rRx, ChrW(&H2), "")
                                TCP_answer_myRx = Replace(TCP_answer_myRx, ChrW(&H3), "")

                                strErrore = "Stampante connessa via TCPIP"

                                'controllo se ricevo risposta 00, anche se prima avevo segnalato una situazione non ok.
                                ApriFinestraMonitor = False
                                ' StatoNonOK records that an earlier reply reported a fault, and
                                ' only then is a recovery message built. Example: after a
                                ' paper-end reply, the next '00' builds 'Stampante connessa via
                                ' TCPIP - Carta OK!'.
                                If StatoNonOK Then
                                    ApriFinestraMonitor = True
                                    If FineCarta Then strErrore &= " - Carta OK!"
                                    If SportelloAperto Then strErrore &= " - Sportello OK!"
                                    If DisplayDisconnesso Then strErrore &= " - Display OK!"
                                    If ErroGraveStampante Then strErrore &= " - Risolto Errore!"

                                End If

                                'resetto gli status legati a fine carta etc, così al prossimo loop se appaiono condizioni avverse, le segnala e crea file Log etc,
                                'altrimenti la gestione rimarrebbe operativa anche a condizione avverse rientrate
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

                                'Rimuovo eventuali file Log; il loop successivo li ricrea se necessario, altrimenti li lascia cancellati.
                                Try
                                    ' Each marker file is handled only when its File setting is 1.
                                    ' An IO exception in any step skips the remaining deletions,
                                    ' and the empty Catch lets processing carry on.
                                    If FileFineCarta = 1 Then
                                        PathRichiesta = PathFile & "\" & "Fine_Carta.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If SonoPresentiRichAzione Then
                                            File.Delete(PathRichiesta)
                                        End If
                                    End If

                                    If FileSportello = 1 Then
                                        PathRichiesta = PathFile & "\" & "Sportello_Aperto.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If SonoPresentiRichAzione Then
                                            File.Delete(PathRichiesta)
                                        End If
                                    End If

                                    If FileDisplay = 1 Then
                                        PathRichiesta = PathFile & "\" & "Display_Non_OK.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If SonoPresentiRichAzione Then
                                            File.Delete(PathRichiesta)
                                        End If
                                    End If

                                    If FileErroGrave = 1 Then
                                        PathRichiesta = PathFile & "\" & "Errore_Grave.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If SonoPresentiRichAzione Then
                                            File.Delete(PathRichiesta)
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try

                                ' The recovery text goes to the monitor only when CheckBox92 is
                                ' ticked and a fault was pending, so plain successes add nothing
                                ' to the monitor.
                                If CheckBox92.Checked And ApriFinestraMonitor Then
                                    ScriviMonitor(strErrore)
                                End If

                                ' The branches are tested in order and the first match wins; they
                                ' compare ComandoAttuale, which begins with PrimoCarattere. Each
                                ' match stores Tre under a TAG slot number through ScriviInTAG
                                ' when FileResponse is 1. For 't/', '0/', '9/' and 'X/' a match
                                ' also appends a tagged line to t09X_buf when t09Xce is set. A
                                ' command that matches no branch stores nothing.
                                If FileResponse = 1 Or t09Xce Then
                                    If ComandoAttuale.Substring(0, 2) = "t/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(1, Tre)
                                        End If

                                        If t09Xce Then
                                            t09X_buf &= "<t>" & TCP_answer_myRx & ControlChars.NewLine
                                        End If

                                    ElseIf ComandoAttuale.Length = 4 And ComandoAttuale = "0/1/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(2, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Length = 4 And ComandoAttuale = "0/2/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(15, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Length = 7 AndAlso ComandoAttuale.Substring(0, 4) = "0/2/" Then
                                        If ComandoAttuale.Substring(0, 4) = "0/2/" Then
                                            If Not ModelloNewFW Then
                                                If FileResponse = 1 Then
                                                    ScriviInTAG(16, Tre)
                                                End If
                                            Else
                                                If FileResponse = 1 Then
                                                    ScriviInTAG(15, Tre)
                                                End If
                                            End If
                                        End If
                                    ElseIf ComandoAttuale.Length = 4 And ComandoAttuale = "0/3/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(17, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Length = 2 And ComandoAttuale = "0/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(3, Tre)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<0>" & TCP_answer_myRx & ControlChars.NewLine
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "9/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(4, Tre)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<9>" & TCP_answer_myRx & ControlChars.NewLine
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "X/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(5, Tre)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<X>" & TCP_answer_myRx & ControlChars.NewLine
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "i/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(6, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = ",/" Then
                                        If FileResponse = 1 Then
                                            If ComandoAttuale.Length >= 4 Then
                                                If ComandoAttuale.Substring(2, 2) = "10" Then
                                                    ScriviInTAG(7, Tre)
                                                ElseIf ComandoAttuale.Substring(2, 2) = "18" Then
                                                    ScriviInTAG(18, Tre)
                                                End If
                                            End If
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "e/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(19, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "a/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(8, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "v/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(9, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "d/" Then
                                        If FileResponse = 1 Then
                                            Dim PosFinale As String = ComandoAttuale.Substring(2)
                                            Sep = PosFinale.IndexOf("/")
                                            If Sep = -1 Then
                                                TAG_CMD_d_DPTnumero = ""
                                            Else
                                                TAG_CMD_d_DPTnumero = PosFinale.Substring(0, Sep).Trim
                                            End If
                                            ScriviInTAG(10, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = ":/" Then
                                        If FileResponse = 1 Then
                                            Dim PosFinale As String = ComandoAttuale.Substring(2)
                                            Sep = PosFinale.IndexOf("/")
                                            If Sep = -1 Then
                                                TAG_CMD_2PUNTI_DPTnumero = ""
                                            Else
                                                TAG_CMD_2PUNTI_DPTnumero = PosFinale.Substring(0, Sep).Trim
                                            End If
                                            ScriviInTAG(11, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "{/" Then
                                        If FileResponse = 1 Then
                                            Dim PosFinale As String = ComandoAttuale.Substring(2)
                                            Sep = PosFinale.IndexOf("/")
                                            If Sep = -1 Then
                                                TAG_CMD_GRAFFA_numero = ""
                                            Else
                                                TAG_CMD_GRAFFA_numero = PosFinale.Substring(0, Sep).Trim
                                            End If
                                            ScriviInTAG(12, Tre)
                                        End If
                                    ElseIf ComandoAttuale.Substring(0, 2) = "z/" Then 'Possibile sia 4 che 7 (errore)
                                        If FileResponse = 1 Then
                                            Dim SubtotRichiesto As Integer = 0

                                            Dim PosFinale As String = ComandoAttuale.Substring(2)
                                            Sep = PosFinale.IndexOf("/")
                                            If Sep > -1 Then
                                                PosFinale = PosFinale.Substring(Sep + 1)
                                                Sep = PosFinale.IndexOf("/")
                                                If Sep > -1 Then
                                                    PosFinale = PosFinale.Substring(Sep + 1)
                                                    Sep = PosFinale.IndexOf("/")
                                                    If Sep > -1 Then
                                                        PosFinale = PosFinale.Substring(0, Sep).Trim
                                                        If PosFinale = "2" Then
                                                            SubtotRichiesto = 2
                                                        ElseIf PosFinale = "3" Then
                                                            SubtotRichiesto = 3
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If SubtotRichiesto = 2 Then
                                                ScriviInTAG(13, Tre)
                                            ElseIf SubtotRichiesto = 3 Then
                                                ScriviInTAG(14, Tre)
                                            End If
                                        End If
                                    ElseIf ModelloNewFW AndAlso ComandoAttuale.StartsWith("0/4/", StringComparison.Ordinal) Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(20, Tre)
                                        End If
                                    End If

                                End If
                                If OrCompattoVerboso > 0 Then
                                    ScriviLog(9, "     Condizione stampante DCR: OK", "", 0)
                                    ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                End If

                                ' A '00' answer to a check while stato is 1 arms the cancel: stato
                                ' 2 makes the next pass send '+/'. A '00' answer while stato is 3
                                ' is the reply to that '+/', and it ends the loop.
                                If In_Ristampa And stato = 1 Then
                                    stato = 2
                                End If
                                If stato = 3 Then
                                    GoTo FineLoop
                                End If

                            Else
                                ' Every non-'00' reply first goes through DammiPostaction with its
                                ' code. The branches below read PostAction and PostActionError
                                ' after this call, both for the generic case and for the exception
                                ' records.
                                DammiPostaction(Rx_reply)

                                ' '1A' means busy. The marker files are removed, the loop waits 50
                                ' ms and tries again. Outside a check the same row is resent.
                                ' During a check another '?/' is sent, because x was already
                                ' stepped back when the check was issued.
                                If Rx_reply = "1A" Then
                                    'stampante in stampa

                                    Try
                                        If FileFineCarta = 1 Then
                                            PathRichiesta = PathFile & "\" & "Fine_Carta.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                        If FileSportello = 1 Then
                                            PathRichiesta = PathFile & "\" & "Sportello_Aperto.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                        If FileDisplay = 1 Then
                                            PathRichiesta = PathFile & "\" & "Display_Non_OK.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                        If FileErroGrave = 1 Then
                                            PathRichiesta = PathFile & "\" & "Errore_Grave.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try

                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: STAMPANTE BUSY", "", 0)
                                        ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If

                                    System.Threading.Thread.Sleep(50)

                                    If In_Ristampa Then
                                        InUnCommento = True
                                    Else
                                        x -= 1
                                        InUnCommento = False
                                    End If
                                    GoTo prossimo_tentativo


                                ElseIf Rx_reply = "78" Or Rx_reply = "70" Or Rx_reply = "A7" Then 'Non penso sia previsto in una stampante reale
                                    'stampante ok periodo inattivo
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: PERIODO INATTIVO", "", 0)
                                        ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If

                                    FineCarta = False
                                    SportelloAperto = False
                                    ErroGraveStampante = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = False
                                    ' The monitor line is written only if it differs from the
                                    ' ListBox4 entry at ListBox1's last index, so a condition that
                                    ' repeats does not add the same line again. The same test
                                    ' guards every monitor message in this method.
                                    If CheckBox92.Checked Then
                                        ApriFinestraMonitor = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa TCPIP - PERIODO INATTIVO!" Then
                                                ApriFinestraMonitor = True
                                            End If
                                        End If
                                        If Not ApriFinestraMonitor Then
                                            ScriviMonitor("Stampante DCR connessa TCPIP - PERIODO INATTIVO!")
                                        End If
                                    End If

                                    System.Threading.Thread.Sleep(50)

                                    InUnCommento = True
                                    If Not In_Ristampa Then
                                        x -= 1
                                    End If
                                    GoTo prossimo_tentativo


                                ElseIf Rx_reply = cPaperEnd Then

                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: CARTA FINITA", "", 0)
                                        ScriviLog(9, "            Busy: NO, Fine Carta: SI, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If

                                    FineCarta = True
                                    SportelloAperto = False
                                    ErroGraveStampante = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = True

                                    ' The marker is written only when it is absent, so its line
                                    ' keeps the time the condition was first seen. A later '00' or
                                    ' '1A' reply, or a different condition, removes it.
                                    If FileFineCarta = 1 Then
                                        'crea il file FineCarta.LOG
                                        PathRichiesta = PathFile & "\" & "Fine_Carta.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If Not SonoPresentiRichAzione Then
                                            'scrivo il file senza condividerlo
                                            Try
                                                ' Builds day/month/year hour:minute:second, padding
                                                ' every part except the year to two digits. For
                                                ' example, 7 h 3 min 9 s becomes '07:03:09'.
                                                DataOraLog = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Year.ToString.Trim & " " & DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c)

                                                ' StreamWriter creates the file or overwrites it. A
                                                ' failure while writing is caught and ignored, and
                                                ' the reply handling goes on.
                                                Using outputFile As New StreamWriter(PathRichiesta)
                                                    outputFile.WriteLine(DataOraLog & " - FINE CARTA")
                                                    outputFile.Close()
                                                End Using

                                            Catch ex2 As Exception
                                            End Try
                                        End If
                                    End If

                                    Try
                                        If FileSportello = 1 Then
                                            'cancella file sportello, se esiste
                                            PathRichiesta = PathFile & "\" & "Sportello_Aperto.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                        If FileDisplay = 1 Then
                                            'cancella file Display, se esiste
                                            PathRichiesta = PathFile & "\" & "Display_Non_OK.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                        If FileErroGrave = 1 Then
                                            'cancella file Errore_Grave, se esiste
                                            PathRichiesta = PathFile & "\" & "Errore_Grave.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                    Catch ex3 As Exception
                                    End Try

                                    'scrivi eventuale messaggio in finestra Monitor
                                    If CheckBox92.Checked Then
                                        ApriFinestraMonitor = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa TCPIP - Fine Carta!" Then
                                                ApriFinestraMonitor = True
                                            End If
                                        End If
                                        If Not ApriFinestraMonitor Then
                                            ScriviMonitor("Stampante DCR connessa TCPIP - Fine Carta!")
                                        End If
                                    End If

                                    ' stato is reset on every paper-end reply and set to 1 only
                                    ' when FineCartaAnnullo is 1 and the fiscal status flags it. A
                                    ' flag seen on an earlier paper-end reply is therefore dropped
                                    ' if a later one lacks it.
                                    stato = 0

                                    ' Rx_fiscal is read as a hexadecimal byte, and the
                                    ' subtractions remove 128 down to 8, leaving the value modulo
                                    ' 8; 4 or more sets stato to 1. Example: '2C' is 44, minus 32
                                    ' gives 12, minus 8 gives 4, so stato becomes 1. '23' is 35,
                                    ' minus 32 gives 3, so stato stays 0. A non-hex field throws
                                    ' and goes to the outer Catch.
                                    If FineCartaAnnullo = 1 Then
                                        CarDataAnnullo = 0
                                        CarDataAnnullo = Convert.ToInt32(Rx_fiscal, 16)
                                        If CarDataAnnullo >= 128 Then CarDataAnnullo -= 128
                                        If CarDataAnnullo >= 64 Then CarDataAnnullo -= 64
                                        If CarDataAnnullo >= 32 Then CarDataAnnullo -= 32
                                        If CarDataAnnullo >= 16 Then CarDataAnnullo -= 16
                                        If CarDataAnnullo >= 8 Then CarDataAnnullo -= 8
                                        If CarDataAnnullo >= 4 Then stato = 1
                                    End If
                                    ' After a 50 ms pause the next pass sends '?/'. Outside a
                                    ' check x is stepped back, so once the printer answers '00'
                                    ' the same row is resent. If stato is 1 at that point, '+/' is
                                    ' sent instead.
                                    System.Threading.Thread.Sleep(50)

                                    InUnCommento = True
                                    If Not In_Ristampa Then
                                        x -= 1
                                    End If
                                    GoTo prossimo_tentativo

                                ElseIf Rx_reply = cSpoOpen Then
                                    'stampante ok sportello aperto
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: SPORTELLO APERTO", "", 0)
                                        ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: APERTO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If

                                    SportelloAperto = True
                                    FineCarta = False
                                    ErroGraveStampante = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = True
                                    If FileSportello = 1 Then
                                        'crea il file sportello.LOG
                                        PathRichiesta = PathFile & "\" & "Sportello_Aperto.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If Not SonoPresentiRichAzione Then
                                            'scrivo il file senza condividerlo
                                            Try
                                                DataOraLog = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Year.ToString.Trim & " " & DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c)

                                                Using outputFile As New StreamWriter(PathRichiesta)
                                                    outputFile.WriteLine(DataOraLog & " - SPORTELLO APERTO")
                                                    outputFile.Close()
                                                End Using

                                            Catch ex2 As Exception
                                            End Try
                                        End If

                                    End If

                                    Try
                                        If FileFineCarta = 1 Then
                                            'cancella file fine carta, se esiste
                                            PathRichiesta = PathFile & "\" & "Fine_Carta.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                        If FileDisplay = 1 Then
                                            'cancella file Display, se esiste
                                            PathRichiesta = PathFile & "\" & "Display_Non_OK.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                        If FileErroGrave = 1 Then
                                            'cancella file Errore_Grave, se esiste
                                            PathRichiesta = PathFile & "\" & "Errore_Grave.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                    Catch ex3 As Exception
                                    End Try

                                    'scrivi eventuale messaggio in finestra Monitor
                                    If CheckBox92.Checked Then
                                        ApriFinestraMonitor = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa TCPIP - Sportello Stampante aperto!" Then
                                                ApriFinestraMonitor = True
                                            End If
                                        End If
                                        If Not ApriFinestraMonitor Then
                                            ScriviMonitor("Stampante DCR connessa TCPIP - Sportello Stampante aperto!")
                                        End If
                                    End If
                                    System.Threading.Thread.Sleep(50)
                                    InUnCommento = True
                                    If Not In_Ristampa Then
                                        x -= 1
                                    End If
                                    GoTo prossimo_tentativo

                                ElseIf Rx_reply = cDispNok Then
                                    'stampante ok display non collegato
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: DISPLAY NON CONNESSO", "", 0)
                                        ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: DISCONNESSO, Errore grave: NO", "", 0)
                                    End If

                                    DisplayDisconnesso = True
                                    FineCarta = False
                                    SportelloAperto = False
                                    ErroGraveStampante = False
                                    StatoNonOK = True
                                    If FileDisplay = 1 Then
                                        'crea il file Display.LOG
                                        PathRichiesta = PathFile & "\" & "Display_Non_OK.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If Not SonoPresentiRichAzione Then
                                            'scrivo il file senza condividerlo
                                            Try
                                                DataOraLog = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Year.ToString.Trim & " " & DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c)

                                                Using outputFile As New StreamWriter(PathRichiesta)
                                                    outputFile.WriteLine(DataOraLog & " - DISPLAY DISCONNESSO")
                                                    outputFile.Close()
                                                End Using

                                            Catch ex2 As Exception
                                            End Try
                                        End If
                                    End If

                                    Try
                                        If FileFineCarta = 1 Then
                                            'cancella file fine carta, se esiste
                                            PathRichiesta = PathFile & "\" & "Fine_Carta.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                        If FileSportello = 1 Then
                                            'cancella file Sportello, se esiste
                                            PathRichiesta = PathFile & "\" & "Sportello_Aperto.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                        If FileErroGrave = 1 Then
                                            'cancella file Errore_Grave, se esiste
                                            PathRichiesta = PathFile & "\" & "Errore_Grave.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                    Catch ex3 As Exception
                                    End Try

                                    'scrivi eventuale messaggio in finestra Monitor
                                    If CheckBox92.Checked Then
                                        ApriFinestraMonitor = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa TCPIP - Display disconnesso!" Then
                                                ApriFinestraMonitor = True
                                            End If
                                        End If
                                        If Not ApriFinestraMonitor Then
                                            ScriviMonitor("Stampante DCR connessa TCPIP - Display disconnesso!")
                                        End If
                                    End If
                                    System.Threading.Thread.Sleep(50)
                                    InUnCommento = True
                                    If Not In_Ristampa Then
                                        x -= 1
                                    End If
                                    GoTo prossimo_tentativo


                                ElseIf Rx_reply = "2A" Or Rx_reply = "2B" Or Rx_reply = "2D" Or Rx_reply = "2E" Or Rx_reply = "2F" Or Rx_reply = "30" Or Rx_reply = "31" Or Rx_reply = "32" Or Rx_reply = "3C" _
                                    Or Rx_reply = "57" Or Rx_reply = "58" Or Rx_reply = "59" Or Rx_reply = "5A" Then
                                    'stampante errore grave
                                    ErroGraveStampante = True
                                    FineCarta = False
                                    SportelloAperto = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = True
                                    If FileErroGrave = 1 Then
                                        If Rx_reply = "2A" Then
                                            modofinale = "Codice Errore 42: Tastiera scollegata"
                                        ElseIf Rx_reply = "2B" Then
                                            modofinale = "Codice Errore 43: Problema Batteria Tampone"
                                        ElseIf Rx_reply = "2D" Then
                                            modofinale = "Codice Errore 45: Errore Taglierina"
                                        ElseIf Rx_reply = "2E" Then
                                            modofinale = "Codice Errore 46: Stampante scollegata"
                                        ElseIf Rx_reply = "2F" Then
                                            modofinale = "Codice Errore 47: Stampante surriscaldata"
                                        ElseIf Rx_reply = "30" Then
                                            modofinale = "Codice Errore 48: Memoria Fiscale scollegata"
                                        ElseIf Rx_reply = "31" Then
                                            modofinale = "Codice Errore 49: Errore Fatale"
                                        ElseIf Rx_reply = "32" Then
                                            modofinale = "Codice Errore 50: Jumper inseriti"
                                        ElseIf Rx_reply = "3C" Then
                                            modofinale = "Codice Errore 60: Memoria Fiscale esaurita"
                                        ElseIf Rx_reply = "57" Then
                                            modofinale = "Codice Errore 87: SD piena"
                                        ElseIf Rx_reply = "58" Then
                                            modofinale = "Codice Errore 88: SD vecchia"
                                        ElseIf Rx_reply = "59" Then
                                            modofinale = "Codice Errore 89: SD oltre i limiti"
                                        ElseIf Rx_reply = "5A" Then
                                            modofinale = "Codice Errore 90: Fiscal COMM problem"
                                        End If

                                        If OrCompattoVerboso > 0 Then
                                            ScriviLog(9, "     Condizione stampante DCR: " & modofinale, "", 0)
                                            ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: SI", "", 0)
                                        End If

                                        'Impostazione file Errore_Grave.LOG
                                        PathRichiesta = PathFile & "\Errore_Grave.LOG"
                                        SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                        If Not SonoPresentiRichAzione Then
                                            'scrivo il file senza condividerlo
                                            Try
                                                DataOraLog = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & DateTime.Now.Year.ToString.Trim & " " & DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c)

                                                Using outputFile As New StreamWriter(PathRichiesta)
                                                    outputFile.WriteLine(DataOraLog & " - " & modofinale)
                                                    outputFile.Close()
                                                End Using

                                            Catch ex2 As Exception
                                            End Try
                                        End If
                                    End If

                                    'cancello eventuali files FINECARTA.Log, SPORTELLO.Log, DISPLAY_Non_OK.Log
                                    Try
                                        If FileFineCarta = 1 Then
                                            PathRichiesta = PathFile & "\Fine_Carta.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                        If FileSportello = 1 Then
                                            PathRichiesta = PathFile & "\Sportello_Aperto.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If
                                        If FileDisplay = 1 Then
                                            PathRichiesta = PathFile & "\Display_Non_OK.LOG"
                                            SonoPresentiRichAzione = File.Exists(PathRichiesta)
                                            If SonoPresentiRichAzione Then
                                                File.Delete(PathRichiesta)
                                            End If
                                        End If

                                    Catch ex3 As Exception
                                    End Try

                                    'scrivi eventuale messaggio in finestra Monitor
                                    If CheckBox92.Checked Then
                                        ApriFinestraMonitor = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa TCPIP - Errore grave, richiesto intervento tecnico." Then
                                                ApriFinestraMonitor = True
                                            End If
                                        End If
                                        If Not ApriFinestraMonitor Then
                                            ScriviMonitor("Stampante DCR connessa TCPIP - Errore grave, richiesto intervento tecnico.")
                                        End If
                                    End If
                                    ' InUnCommento is cleared because the loop ends here and no
                                    ' check follows. The record goes into slot TAG_Ecc_pnt: the
                                    ' 1-based row number, ComandoAttuale, the three status fields
                                    ' and the PostAction data. TAG_Ecc_pnt then advances by one
                                    ' per record.
                                    InUnCommento = False
                                    If FileResponse = 1 Then
                                        ScontrinoOk = False
                                        aTAG_Ecc(TAG_Ecc_pnt) = 1
                                        aTAG_Eccnumriga(TAG_Ecc_pnt) = x + 1
                                        aTAG_Ecccom(TAG_Ecc_pnt) = ComandoAttuale
                                        aTAG_Eccreply(TAG_Ecc_pnt) = Rx_reply
                                        aTAG_Eccdevstatus(TAG_Ecc_pnt) = Rx_devices
                                        aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = Rx_fiscal
                                        aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                        aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                        TAG_Ecc_pnt += 1
                                    End If
                                    GoTo FineLoop
                                Else
                                    'Altre condizioni, più o meno inconsistenti da gestire
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: " & PostActionError & " - Post Action: " & PostAction.ToString.Trim, "", 0)
                                        ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If

                                    'assegno le azioni da svolgere su errore
                                    If PostAction = 9 Then
                                        InUnCommento = False
                                        If FileResponse = 1 Then
                                            ScontrinoOk = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = x + 1
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ComandoAttuale
                                            aTAG_Eccreply(TAG_Ecc_pnt) = Rx_reply
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = Rx_devices
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = Rx_fiscal
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        GoTo FineLoop

                                        'Riproposizione stesso comando
                                    ElseIf PostAction = 1 Then
                                        x -= 1
                                        InUnCommento = False
                                    ElseIf PostAction = 2 Then
                                        'annullo lo scontrino, invio comando di annullo '+/'
                                        If FileResponse = 1 Then
                                            ScontrinoOk = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = x + 1
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ComandoAttuale
                                            aTAG_Eccreply(TAG_Ecc_pnt) = Rx_reply
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = Rx_devices
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = Rx_fiscal
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        InUnCommento = False
                                        If AnnulloSuErrore Then
                                            AnnullaPerErrore = True

                                            GoTo Stampa_Annullata_per_Errore
                                        End If

                                        'devo chiudere con +/ e annullare
                                    ElseIf PostAction = 3 Then

                                        If FileResponse = 1 Then
                                            ScontrinoOk = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = x + 1
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ComandoAttuale
                                            aTAG_Eccreply(TAG_Ecc_pnt) = Rx_reply
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = Rx_devices
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = Rx_fiscal
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        System.Threading.Thread.Sleep(50)
                                        InUnCommento = True
                                        If AnnulloSuErrore Then
                                            AnnullaPerErrore = True

                                            GoTo Stampa_Annullata_per_Errore
                                        End If
                                    ElseIf PostAction = 4 Then
                                        'continua e basta
                                        System.Threading.Thread.Sleep(50)
                                        If Not In_Ristampa Then
                                            x -= 1
                                        End If
                                        InUnCommento = True
                                    ElseIf PostAction = 5 Then
                                        x -= 1
                                        InUnCommento = False
                                    End If

                                End If

                            End If

                        Else

                            ' Reached when the stream cannot be read after a send. The receipt is
                            ' abandoned through FineLoop with In_ErroreTCP False, so the
                            ' connection-error path is not taken.
                            If OrCompattoVerboso > 0 Then
                                ScriviLog(9, "     Errore su invio comando. Scontrino abbandonato.", "", 0)
                            End If
                            GoTo FineLoop
                        End If
                    End If

                Catch exTCP As Exception
                    ScontrinoOk = False
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(9, "     Errore su comando: " & exTCP.Message, "", 0)
                    End If
                End Try

            End If
' Every path that wants a different next step changes x, InUnCommento or stato before jumping
' here; Next then adds one to x.
prossimo_tentativo:
        Next

' All three labels share the closing code. A normal end, a cancel on error and a cancel on timeout
' differ only in the flags and stato they leave set.
FineLoop:

Stampa_Annullata_per_Errore:
Stampa_Annullata_per_timeout:

        ' If the last send found the stream not writable, the run ends through the
        ' connection-error path instead of writing the outcome files.
        If In_ErroreTCP Then GoTo PuntoErrore

        ' The semaphore is written before the .FMN and response files, for every outcome that
        ' reaches this point.
        If FileSemaforo = 1 Then
            ScriviSemaforo()
        End If

        ' The .FMN file in CartellaLOG is named from Matricola followed by the year and the
        ' zero-padded month and day. It is overwritten with the whole of t09X_buf.
        If t09Xce And t09X_buf.Length > 0 Then
            'scrivi il file
            Dim PathFMN As String = CartellaLOG & "\" & Matricola & DateTime.Now.Year.ToString.Trim & DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & ".FMN"
            Try
                Using outputFile As New StreamWriter(PathFMN, False)
                    outputFile.Write(t09X_buf)
                    outputFile.Flush()
                    outputFile.Close()
                End Using
            Catch ex7 As Exception
            End Try
        End If

        ' The order of the tests matters. A completed cancel (stato 3) or either cancel flag gives
        ' 'ANNULLATO'; otherwise the result is 'OK', or 'NON OK' if ScontrinoOk was cleared.
        ' ScriviResponse runs before the '+/' for the flag-driven cancels is sent below, so that
        ' send does not affect TAG_esito.
        If FileResponse = 1 Then
            'Vedo l'esito
            If stato = 3 Then
                TAG_esito = "ANNULLATO"
            ElseIf AnnullaPerErrore Or AnnullaPerTimeout Then
                TAG_esito = "ANNULLATO"
            Else
                TAG_esito = "OK"
                If Not ScontrinoOk Then TAG_esito = "NON OK"
            End If
            ScriviResponse()
        End If

        ' After a completed cancel, the receipt text in BufferTemp is written over
        ' PathImportaAnnullato. A write failure is caught and ignored.
        If stato = 3 Then
            'Lo salva in ANNULLATO
            Try
                Using outputFile As New StreamWriter(PathImportaAnnullato, False)
                    outputFile.Write(BufferTemp)   'lo ha già listato prima
                    outputFile.Flush()
                    outputFile.Close()
                End Using
            Catch ex10 As Exception
            End Try

        ElseIf AnnullaPerErrore Then

            ' For a cancel on error only '+/' is sent. BufferTemp is not written on this path,
            ' unlike the completed-cancel and timeout paths.
            If OrCompattoVerboso > 0 Then
                ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Errore comando SF20", "", 0)
            End If
            'chiusura forzata, e successivamente annullo dello scontrino
            Dim ComandoInviato As Boolean = InviaUnoTCP_DCR("+/")

        ElseIf AnnullaPerTimeout Then

            If OrCompattoVerboso > 0 Then
                ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Timeout su risposta a comando SF20", "", 0)
            End If
            'chiusura forzata, e successivamente annullo dello scontrino
            Dim ComandoInviato As Boolean = InviaUnoTCP_DCR("+/")
            ' On timeout, BufferTemp is written to PathImportaAnnullato only if the '+/' went out
            ' and the first two characters of RitornaCom, taken as its reply code, are '00'.
            If ComandoInviato Then
                Dim RispostaAnnullo As String = RitornaCom.Substring(0, 2)
                If RispostaAnnullo = "00" Then
                    If OrCompattoVerboso > 0 Then
                        ScriviLog(9, "     Avvio ristampa dello scontrino dopo il Timeout su risposta a comando SF20", "", 0)
                    End If
                    'Lo salva in NON_STAMPATO
                    Try
                        Using outputFile As New StreamWriter(PathImportaAnnullato, False)
                            outputFile.Write(BufferTemp)   'lo ha già listato prima
                            outputFile.Flush()
                            outputFile.Close()
                        End Using
                    Catch ex10 As Exception
                    End Try
                End If
            End If
        End If


        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "Fine Elaborazione File " & NomeFileInStampa, "", 2)
        End If
        ' In demo mode the method returns here, leaving FileInStampa set and Timer_Check
        ' untouched.
        If DemoTecnicoAttiva Then Exit Sub
        ' Clearing FileInStampa and stamping DataOraImporta mark the printing as finished. The
        ' Importa worker starts only when StatoServer is 1 and no import is already active, with
        ' lChiudiImporta and Importabusy reset before RunWorkerAsync.
        FileInStampa = False
        DataOraImporta = Date.Now()
        'parte il timer che fa l'import e i vari lavori
        If StatoServer = 1 And ImportaAttivo = False Then
            'attivare modifiche di import da cartella
            lChiudiImporta = False
            Importabusy = False
            ImportaAttivo = True
            Importa.WorkerReportsProgress = True
            Importa.WorkerSupportsCancellation = True
            Importa.RunWorkerAsync()
        End If

        ' Timer_Check is restarted at 3000 ms on every normal finish, whether or not Importa was
        ' started.
        Timer_Check.Interval = 3000
        Timer_Check.Enabled = True
        Exit Sub

' Connection-error path. The service is marked inactive so the next call to this method reopens it
' through ApriTCPIP. Stream and client are closed, and errors while closing are ignored. Unlike
' the normal finish, this path writes no outcome files, leaves FileInStampa as it is and does not
' restart Timer_Check.
PuntoErrore:
        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex6 As Exception

        End Try

        ' The abandon message goes to the monitor only when CheckBox92 is ticked and the same text
        ' is not already the entry being compared.
        If CheckBox92.Checked Then
            ApriFinestraMonitor = False
            If ListBox1.Items.Count > 0 Then
                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Errore connessione stampante DCR via TCPIP. Scontrino abbandonato." Then
                    ApriFinestraMonitor = True
                End If
            End If
            If Not ApriFinestraMonitor Then
                ScriviMonitor("Errore connessione stampante DCR via TCPIP. Scontrino abbandonato.")
            End If
        End If
    End Sub
End Class
