' Polls a printer over UDP for its status and turns the reply into the form's status flags, the
' error log files and the monitor list. The check runs in two timed phases on RXUdpClient: an ENQ,
' optionally preceded by CAN, must draw a reply, then the command frame is sent and its reply
' awaited. Both phases wait by pumping DoEvents until the shared flags WaitRispostaUDP and
' WaitRispostaComandoUDP turn False or a timeout fires, and both retry under the same count. Once
' ACK has been sent, the first two characters of RispostaComandoUDP choose a branch. Every way out
' resets CheckInCorso and sets the next Timer_Check interval.
Imports System.IO
Imports System.Threading

Partial Public Class Main
    Inherits Form

    ''' <summary>
    ''' nRetry is the number of attempts allowed in each phase, counted again from the start for the
    ''' second phase; a value of 0 or 1 allows one attempt.
    ''' </summary>
    Private Sub InviaCheckUDP(ByVal nRetry As Integer)

        ' CheckInCorso stays True for the whole check, and every exit below, including the Catch,
        ' sets it back to False before leaving.
        CheckInCorso = True

        Dim TestoStampa As String

        Dim CartellaDati As String = ""

        Dim TimeCorrente, TimeIniziale As Date
        Dim TimerScaduto As Boolean

        Dim FileLOG As Boolean = False
        Dim NomeFileLOG As String = ""
        Dim DataOra As String = ""

        Dim Parametro As String

        Dim TimeOutPrint As Long

        Dim TimerDurataRisposta As Long

        Dim ctr As Integer

        Dim DatiRicevuti As String
        Dim Stato, Errore As String

        Dim ElapsedTimeComando As TimeSpan
        Dim nElapsedTimeComando As Long

        Dim BytesComandoUDP As Byte()

        ' The LOG files go to CartellaLOG if it is set, otherwise to CartellaRicerca, otherwise to
        ' the application folder.
        If CartellaLOG.Length > 0 Then
            CartellaDati = CartellaLOG
        Else
            If CartellaRicerca.Length > 0 Then
                CartellaDati = CartellaRicerca
            Else
                CartellaDati = Module1.AppPath
            End If
        End If

        ' The prefix from PrimoCarattere can be toggled by the "06" branch below, so the next
        ' check sends a different frame.
        Parametro = Module1.PrimoCarattere & "?/"

        ' Keeps the caller's retry count so the command phase can start again from it after the
        ' ENQ phase has used some up.
        ctr = nRetry

        ' Both phases use the same timeout in milliseconds; a value of 0 or less turns the timeout
        ' checks off, and the wait loops then end only when the flags are cleared.
        TimerDurataRisposta = Module1.TimeoutRisposta
        TimeOutPrint = Module1.TimeoutRisposta

        TimerScaduto = False
        nElapsedTimeComando = 0

        ' Both wait flags start False so that stale state from an earlier check cannot end a wait
        ' early.
        WaitRispostaUDP = False

        WaitRispostaComandoUDP = False

        ' CompletaSF20 leaves the finished frame in ComandoSF20, which is read back here as the
        ' text to send.
        CompletaSF20(Parametro)
        Parametro = ComandoSF20

        ' The frame is encoded with the system default code page, so any non-ASCII character in it
        ' depends on the machine's settings.
        BytesComandoUDP = System.Text.Encoding.Default.GetBytes(Parametro)

        Try

            ' Connect fixes the default remote end point, which is why the later Send calls pass
            ' only a buffer and a length.
            RXUdpClient.Connect(Module1.IPprint, Module1.PortaUDP)

            ' ENQ phase: repeats until a reply other than NAK or ERR arrives, or until the retries
            ' run out.
            Do

                nElapsedTimeComando = 0
                TimerScaduto = False

                'invio CAN prima dell'intera trama
                If Module1.InviaCAN = 1 Then
                    ' When InviaCAN is 1, a single CAN byte goes out before ENQ on every attempt,
                    ' retries included.
                    RXUdpClient.Send(bCAN, 1)
                End If

                ' The flags are raised before ENQ goes out, so a reply that arrives while DoEvents
                ' runs is not missed; AspettoACKNAK True marks that the awaited reply is the
                ' ACK/NAK to ENQ.
                WaitRispostaUDP = True
                AspettoACKNAK = True

                TimeIniziale = DateTime.Now

                RXUdpClient.Send(bENQ, 1)

                ' DoEvents lets pending events run, and that is the only way WaitRispostaUDP can
                ' become False here apart from the timeout branch.
                Do Until WaitRispostaUDP = False
                    My.Application.DoEvents()
                    If TimerDurataRisposta > 0 Then
                        TimeCorrente = DateTime.Now
                        ElapsedTimeComando = TimeCorrente.Subtract(TimeIniziale)
                        ' Milliseconds are rebuilt from the Minutes, Seconds and Milliseconds
                        ' parts; for 2.35 s elapsed this gives 0*60000 + 2*1000 + 350 = 2350.
                        nElapsedTimeComando = ElapsedTimeComando.Minutes * 60 * 1000 + _
                                              ElapsedTimeComando.Seconds * 1000 + _
                                              ElapsedTimeComando.Milliseconds
                        ' On timeout the reply is cleared, so the NAK/ERR test below fails and
                        ' only TimerScaduto decides what happens next.
                        If nElapsedTimeComando >= TimerDurataRisposta Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            RispostaUDP = ""
                            TimerScaduto = True
                        End If
                    End If
                Loop

                ' NAK or ERR resends CAN/ENQ at once without using up a retry, so a printer that
                ' keeps answering NAK keeps this loop going.
                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                    'NON INVIO IL COMANDO E RIPETO L'INVIO DEL BYTE DI STATO
                    Continue Do
                End If

                ' With nRetry = 3, two timeouts bring it to 1 after two 100 ms pauses, and the
                ' third timeout gives up, so there are three ENQ attempts in all.
                If TimerScaduto = True Then
                    TimerScaduto = False
                    If nRetry > 1 Then
                        'RIPETO IL CHECK
                        nRetry -= 1
                        Thread.Sleep(100)
                        Continue Do
                    Else
                        ' Giving up marks the printer off and asks for another check in 5 seconds.
                        StampanteOff()
                        RispostaUDP = ""
                        If CheckBox92.Checked = True Then
                            Dim flagTrovato As Boolean = False
                            If ListBox1.Items.Count > 0 Then
                                ' The message is written only when the last monitor entry is not
                                ' already the same text; the entry read is the ListBox4 item at
                                ' index ListBox1.Items.Count - 1.
                                If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via UDP" Then flagTrovato = True
                            End If
                            If flagTrovato = False Then ScriviMonitor("Stampante non connessa via UDP")
                        End If
                        CheckInCorso = False
                        Timer_Check.Interval = 5000
                        Timer_Check.Enabled = True
                        Exit Sub
                    End If
                Else
                    'OK: HO RICEVUTO IL PRIMO ACK NAK
                    Exit Do
                End If

            Loop

            'INVIO IL COMANDO UDP PER IL CHECK
            nRetry = ctr

            ' Command phase: same retry rules, but it waits for both the ACK/NAK flag and the
            ' command reply flag.
            Do
                'Invio il comando UDP per la stampante
                AspettoACKNAK = False
                WaitRispostaUDP = True
                WaitRispostaComandoUDP = True

                TimeIniziale = DateTime.Now

                ' The frame goes out once per attempt; the wait clock starts just before it.
                RXUdpClient.Send(BytesComandoUDP, BytesComandoUDP.Length)

                nElapsedTimeComando = 0
                TimerScaduto = False

                ' Both flags must be False, so a lone ACK/NAK is not enough while the command
                ' reply is still pending.
                Do Until WaitRispostaUDP = False And WaitRispostaComandoUDP = False
                    My.Application.DoEvents()
                    If TimeOutPrint > 0 Then
                        TimeCorrente = DateTime.Now
                        ElapsedTimeComando = TimeCorrente.Subtract(TimeIniziale)
                        nElapsedTimeComando = ElapsedTimeComando.Minutes * 60 * 1000 + _
                                              ElapsedTimeComando.Seconds * 1000 + _
                                              ElapsedTimeComando.Milliseconds
                        If nElapsedTimeComando >= TimeOutPrint Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            RispostaUDP = ""
                            TimerScaduto = True
                        End If
                    End If
                Loop

                ' A NAK is cleared and the loop falls through to resend the frame without using a
                ' retry; no EOT is sent, as the existing note says.
                If RispostaUDP = "NAK" Then
                    RispostaUDP = "" 'NON POSSO INVIARE EOT, NON STA IN RICEZIONE...
                ElseIf TimerScaduto = True Then
                    TimerScaduto = False
                    ' Timeouts use up nRetry exactly as in the ENQ phase, and give up with the
                    ' same printer-off handling.
                    If nRetry > 1 Then
                        'RIPETO IL CHECK (COMUNICAZIONE CON STAMPANTE UDP DIFFICILE)
                        nRetry -= 1
                        Thread.Sleep(100)
                        Continue Do
                    Else
                        'problema di comunicazione con la stampante UDP: invio comando a vuoto!
                        StampanteOff()
                        RispostaUDP = ""
                        If CheckBox92.Checked = True Then
                            Dim flagTrovato As Boolean = False
                            If ListBox1.Items.Count > 0 Then
                                If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via UDP" Then flagTrovato = True
                            End If
                            If flagTrovato = False Then ScriviMonitor("Stampante non connessa via UDP")
                        End If
                        CheckInCorso = False
                        Timer_Check.Interval = 5000
                        Timer_Check.Enabled = True
                        Exit Sub
                    End If
                Else
                    'INVIO IL BYTE DI STATO
                    Exit Do
                End If

            Loop

            '###########################################
            'INVIO IL BYTE DI STATO...
            '###########################################
            RXUdpClient.Send(bACK, 1)

            ' This point is reached only after a command reply, once the status byte ACK has been
            ' sent; RispostaComandoUDP holds the printer's text reply.
            DatiRicevuti = RispostaComandoUDP

            ' At least 8 characters are needed, because the error field is read from positions 6
            ' and 7; a shorter or empty reply counts as lost contact.
            If DatiRicevuti.Length < 8 Then
                'PROBLEMA DI COMUNICAZIONE...
                StampanteOff()
                RispostaUDP = ""
                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via UDP" Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante non connessa via UDP")
                End If
                CheckInCorso = False
                Timer_Check.Interval = 5000
                Timer_Check.Enabled = True
                Exit Sub
            End If

            ' Stato is the first two characters of the reply, compared below as a two-character
            ' code such as "00" or "2A".
            Stato = DatiRicevuti.Substring(0, 2)
            Errore = DatiRicevuti.Substring(6, 2)

            ' TestoStampa is filled only in the serious-error branch and is used only for its log
            ' line.
            TestoStampa = ""

            ' The branches are tested in order, so a code that matches an earlier literal never
            ' reaches the cPaperEnd, cSpoOpen or cDispNok tests.
            If Stato = "00" Then
                'STAMPANTE CONNESSA OK!
                Dim InviaMsgOK As String = "Stampante connessa via UDP"
                Dim flagStampaMonitor As Boolean = False
                ' The recovery message lists every condition that was set before, and only when
                ' StatoNonOK shows that an earlier check found a fault.
                If StatoNonOK = True Then
                    flagStampaMonitor = True
                    If FineCarta = True Then InviaMsgOK += " - Carta OK!"
                    If SportelloAperto = True Then InviaMsgOK += " - Sportello OK!"
                    If DisplayDisconnesso = True Then InviaMsgOK += " - Display OK!"
                    If ErroGraveStampante = True Then InviaMsgOK += " - Risolto Errore!"
                End If
                ' Status "00" clears every fault flag and every audio counter, so the next fault
                ' starts from zero.
                RTinPeriodoInattivo = False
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

                'Chiudo TUTTI I FILE LOG DI ERRORE!
                Try

                    ' Each log file is deleted only when its Filexxx setting is 1; a failed delete
                    ' skips the deletions still left, because they share one Try.
                    If FileFineCarta = 1 Then
                        NomeFileLOG = CartellaDati & "\Fine_Carta.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileSportello = 1 Then
                        NomeFileLOG = CartellaDati & "\Sportello_Aperto.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileDisplay = 1 Then
                        NomeFileLOG = CartellaDati & "\Display_Non_OK.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileErroGrave = 1 Then
                        NomeFileLOG = CartellaDati & "\Errore_Grave.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                Catch kk As Exception
                    'errore cancellazione file LOG
                End Try

                ' The OK message is written only after a fault has cleared; on a steady OK state
                ' the generic connected message further down is used.
                If CheckBox92.Checked = True And flagStampaMonitor = True Then
                    ScriviMonitor(InviaMsgOK)
                End If

            ElseIf Stato = "1A" Then
                'STAMPANTE IN STAMPA...

            ElseIf Stato = "78" Or Stato = "70" Or Stato = "A7" Then
                ' Codes "78", "70" and "A7" mark the idle period; this flag also suppresses the
                ' generic connected message after StampanteOn.
                RTinPeriodoInattivo = True
                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via UDP - RT in PERIODO INATTIVO!" Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante connessa via UDP - RT in PERIODO INATTIVO!")
                End If

            ElseIf Stato = cPaperEnd Then
                ' Each fault branch sets its own flag, clears the other three fault flags and
                ' raises StatoNonOK, so at most one of these four flags is True.
                FineCarta = True
                SportelloAperto = False
                ErroGraveStampante = False
                DisplayDisconnesso = False
                StatoNonOK = True

                'scrivo il file errore corrispondente
                If FileFineCarta = 1 Then

                    NomeFileLOG = CartellaDati & "\Fine_Carta.LOG"
                    FileLOG = File.Exists(NomeFileLOG)

                    ' The file is created only when it is missing, so it keeps the time the fault
                    ' was first seen until an OK status or another fault deletes it.
                    If FileLOG = False Then
                        Try
                            ' Each part is padded to two digits where needed, so day 5 and hour 9
                            ' come out as 05 and 09 in a DD/MM/YYYY HH:MM:SS prefix.
                            DataOra = (DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Year.ToString.Trim & " " & _
                                       DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c))
                            ' New StreamWriter creates or overwrites the file; a write failure is
                            ' swallowed and leaves the fault state unchanged.
                            Using FileErr As StreamWriter = New StreamWriter(NomeFileLOG)
                                FileErr.WriteLine(DataOra & " - FINE CARTA")
                                FileErr.Close()
                            End Using
                        Catch ErF As Exception
                            'eccezione: problema scrittura file log
                        End Try
                    End If
                End If

                'Chiudo tutti gli atri file...
                Try

                    ' The log files of the other conditions are removed, so on disk only the file
                    ' of the current fault can remain.
                    If FileSportello = 1 Then
                        NomeFileLOG = CartellaDati & "\Sportello_Aperto.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileDisplay = 1 Then
                        NomeFileLOG = CartellaDati & "\Display_Non_OK.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileErroGrave = 1 Then
                        NomeFileLOG = CartellaDati & "\Errore_Grave.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                Catch kk As Exception
                    'errore cancellazione file LOG
                End Try

                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via UDP - Fine Carta!" Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante connessa via UDP - Fine Carta!")
                End If

            ElseIf Stato = cSpoOpen Then
                ' Same pattern as the paper-end branch: own flag set, the other three cleared, own
                ' log created once, the other logs deleted.
                SportelloAperto = True
                FineCarta = False
                ErroGraveStampante = False
                DisplayDisconnesso = False
                StatoNonOK = True

                'scrivo il file errore corrispondente
                If FileSportello = 1 Then

                    NomeFileLOG = CartellaDati & "\Sportello_Aperto.LOG"
                    FileLOG = File.Exists(NomeFileLOG)

                    If FileLOG = False Then
                        Try
                            DataOra = (DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Year.ToString.Trim & " " & _
                                       DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c))
                            Using FileFS As StreamWriter = New StreamWriter(NomeFileLOG)
                                FileFS.WriteLine(DataOra & " - SPORTELLO APERTO")
                                FileFS.Close()
                            End Using
                        Catch ErFS As Exception
                            'eccezione: problema scrittura file log...
                        End Try
                    End If

                End If

                'Chiudo tutti gli atri file...
                Try

                    If FileFineCarta = 1 Then
                        NomeFileLOG = CartellaDati & "\Fine_Carta.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileDisplay = 1 Then
                        NomeFileLOG = CartellaDati & "\Display_Non_OK.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileErroGrave = 1 Then
                        NomeFileLOG = CartellaDati & "\Errore_Grave.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                Catch kk As Exception
                    'errore cancellazione file LOG
                End Try

                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via UDP - Sportello Stampante aperto!" Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante connessa via UDP - Sportello Stampante aperto!")
                End If

            ElseIf Stato = cDispNok Then
                ' Same pattern for the display fault, with its own file Display_Non_OK.LOG.
                DisplayDisconnesso = True
                FineCarta = False
                SportelloAperto = False
                ErroGraveStampante = False
                StatoNonOK = True

                'scrivo il file errore corrispondente
                If FileDisplay = 1 Then

                    NomeFileLOG = CartellaDati & "\Display_Non_OK.LOG"
                    FileLOG = File.Exists(NomeFileLOG)

                    If FileLOG = False Then
                        Try
                            DataOra = (DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Year.ToString.Trim & " " & _
                                       DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c))
                            Using FileDost As StreamWriter = New StreamWriter(NomeFileLOG)
                                FileDost.WriteLine(DataOra & " - DISPLAY DISCONNESSO")
                                FileDost.Close()
                            End Using
                        Catch ErD As Exception
                            'eccezione: problema scrittura file log...
                        End Try
                    End If

                End If

                'Chiudo tutti gli atri file...
                Try

                    If FileFineCarta = 1 Then
                        NomeFileLOG = CartellaDati & "\Fine_Carta.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileSportello = 1 Then
                        NomeFileLOG = CartellaDati & "\Sportello_Aperto.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileErroGrave = 1 Then
                        NomeFileLOG = CartellaDati & "\Errore_Grave.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                Catch kk As Exception
                    'errore cancellazione file LOG
                End Try

                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via UDP - Display disconnesso!" Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante connessa via UDP - Display disconnesso!")
                End If

            ElseIf Stato = "2A" Or Stato = "2B" Or Stato = "2D" Or Stato = "2E" Or Stato = "2F" Or Stato = "30" Or Stato = "31" Or Stato = "32" Or Stato = "3C" Or Stato = "57" Or Stato = "58" Or Stato = "59" Or Stato = "5A" Then
                ' All thirteen codes share one flag and one monitor message; only the log line
                ' tells them apart.
                ErroGraveStampante = True
                FineCarta = False
                SportelloAperto = False
                DisplayDisconnesso = False
                StatoNonOK = True

                'scrivo il file errore corrispondente
                If FileErroGrave = 1 Then

                    ' The number in each message is the decimal value of the hex code, for example
                    ' 2A = 2*16 + 10 = 42 and 3C = 3*16 + 12 = 60.
                    If Stato = "2A" Then
                        TestoStampa = "Codice Errore 42: Tastiera scollegata"
                    ElseIf Stato = "2B" Then
                        TestoStampa = "Codice Errore 43: Problema Batteria Tampone"
                    ElseIf Stato = "2D" Then
                        TestoStampa = "Codice Errore 45: Errore Taglierina"
                    ElseIf Stato = "2E" Then
                        TestoStampa = "Codice Errore 46: Stampante scollegata"
                    ElseIf Stato = "2F" Then
                        TestoStampa = "Codice Errore 47: Stampante surriscaldata"
                    ElseIf Stato = "30" Then
                        TestoStampa = "Codice Errore 48: Memoria Fiscale scollegata"
                    ElseIf Stato = "31" Then
                        TestoStampa = "Codice Errore 49: Errore Fatale"
                    ElseIf Stato = "32" Then
                        TestoStampa = "Codice Errore 50: Jumper inseriti"
                    ElseIf Stato = "3C" Then
                        TestoStampa = "Codice Errore 60: Memoria Fiscale esaurita"
                    ElseIf Stato = "57" Then
                        TestoStampa = "Codice Errore 87: SD piena"
                    ElseIf Stato = "58" Then
                        TestoStampa = "Codice Errore 88: SD vecchia"
                    ElseIf Stato = "59" Then
                        TestoStampa = "Codice Errore 89: SD oltre i limiti"
                    ElseIf Stato = "5A" Then
                        TestoStampa = "Codice Errore 90: Fiscal COMM problem"
                    End If

                    ' The file keeps the first serious code that was seen; a later, different
                    ' serious code does not overwrite it while the file exists.
                    NomeFileLOG = CartellaDati & "\Errore_Grave.LOG"
                    FileLOG = File.Exists(NomeFileLOG)

                    If FileLOG = False Then
                        Try
                            DataOra = (DateTime.Now.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & _
                                       DateTime.Now.Year.ToString.Trim & " " & _
                                       DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & _
                                       DateTime.Now.Second.ToString.Trim.PadLeft(2, "0"c))
                            Using fileErr As StreamWriter = New StreamWriter(NomeFileLOG)
                                fileErr.WriteLine(DataOra & " - " & TestoStampa)
                                fileErr.Close()
                            End Using
                        Catch ben As Exception
                            'eccezione: problema scrittura file log...
                        End Try
                    End If

                End If

                'Chiudo tutti gli atri file...
                Try

                    ' Clears the other three condition files, so none is left beside
                    ' Errore_Grave.LOG.
                    If FileFineCarta = 1 Then
                        NomeFileLOG = CartellaDati & "\Fine_Carta.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileSportello = 1 Then
                        NomeFileLOG = CartellaDati & "\Sportello_Aperto.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                    If FileDisplay = 1 Then
                        NomeFileLOG = CartellaDati & "\Display_Non_OK.LOG"
                        FileLOG = File.Exists(NomeFileLOG)
                        If FileLOG = True Then File.Delete(NomeFileLOG)
                    End If

                Catch kk As Exception
                    'errore cancellazione file LOG
                End Try

                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via UDP - Errore grave, richiesto intervento tecnico." Then flagTrovato = True
                    End If
                    If flagTrovato = False Then
                        ScriviMonitor("Stampante connessa via UDP - Errore grave, richiesto intervento tecnico.")
                    End If
                End If

            ElseIf Stato = "06" And RichiestaDatiIniziali = False Then
                'Codice di richiesta cifrata dalla stampante...la cambio...
                If Module1.PrimoCarattere = "" Then
                    ' Status "06" outside the initial data request flips the prefix between empty
                    ' and "/", so the next check sends a frame with the other prefix.
                    Module1.PrimoCarattere = "/"
                Else
                    Module1.PrimoCarattere = ""
                End If

                ' The printer is marked off and the serial side is reset too: RispostaRS232 is
                ' cleared and COMattiva is set to False.
                StampanteOff()
                RispostaRS232 = ""
                COMattiva = False

                'chiudo la porta seriale
                Try
                    ' Errors while closing the port are ignored, so the rest of the handling still
                    ' runs.
                    If SerialPort1.IsOpen = True Then SerialPort1.Close()
                Catch ex As Exception
                End Try

                If CheckBox92.Checked = True Then
                    Dim flagTrovato As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via UDP" Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante non connessa via UDP")
                End If
                ' Like the other failures, this path skips StampanteOn and asks for a new check in
                ' 5 seconds.
                CheckInCorso = False
                Timer_Check.Interval = 5000
                Timer_Check.Enabled = True
                Exit Sub

            Else
                ' Any other code, including "06" during the initial data request, only raises
                ' ErroreStampante; the code still falls through to StampanteOn below.
                ErroreStampante = True
                'la stampante va segnalata NON PRONTA
            End If

            '##########################################
            'STAMPANTE TROVATA CONNESSA
            StampanteOn()
            ' Every branch that reaches this point marks the printer on, faults included; only the
            ' idle-period state suppresses the connected message.
            If CheckBox92.Checked = True Then
                If RTinPeriodoInattivo = False Then
                    Dim flagTrovato As Boolean = False
                    Dim fPos As Integer = 0
                    Dim MsgLetto As String = ""
                    If ListBox1.Items.Count > 0 Then
                        MsgLetto = ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim
                        ' The test is a case-insensitive substring match, so any earlier message
                        ' that contains this phrase, such as "... - Fine Carta!", suppresses it;
                        ' "Stampante non connessa via UDP" does not contain it, so the message is
                        ' written after a disconnection.
                        fPos = InStr(1, MsgLetto, "Stampante connessa via UDP", CompareMethod.Text)
                        If fPos > 0 Then flagTrovato = True
                    End If
                    If flagTrovato = False Then ScriviMonitor("Stampante connessa via UDP")
                End If
            End If

            CheckInCorso = False

            ' Polling is every 1 second outside the initial data request and every 5 seconds
            ' during it; only the interval is changed here, and Enabled is left as it was.
            If RichiestaDatiIniziali = False Then
                Timer_Check.Interval = 1000
            Else
                Timer_Check.Interval = 5000
            End If

        Catch ER As Exception
            'qui gestico la stampante NON PRONTA
            StampanteOff()
            ' Any exception, whether from Connect, Send, Substring or the list lookups, lands here
            ' and is treated as a disconnected printer.
            RispostaUDP = ""
            If CheckBox92.Checked = True Then
                Dim flagTrovato As Boolean = False
                If ListBox1.Items.Count > 0 Then
                End If
                ' flagTrovato is never set in this block, so the message is written on every
                ' failure while CheckBox92 is checked.
                If flagTrovato = False Then ScriviMonitor("Stampante non connessa via UDP")
            End If
            CheckInCorso = False
            Timer_Check.Interval = 5000
            Timer_Check.Enabled = True
        End Try

    End Sub

End Class
