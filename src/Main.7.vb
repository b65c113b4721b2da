' Polls a device on SerialPort1 and turns its status reply into application state, monitor
' messages, marker .LOG files and tray or audio notices. Each call first runs a handshake of three
' CAN bytes and ENQ, then sends the command prepared by CompletaSF20, acknowledges the answer with
' ACK and parses it. Both waits spin on shared flags (WaitRispostaRS232, WaitRispostaComandoRS232)
' that other code must clear while My.Application.DoEvents pumps messages, with the answers read
' from RispostaRS232 and RispostaComandoRS232. Status booleans such as FineCarta, StatoNonOK and
' RTinPeriodoInattivo persist between calls, so each check's message depends on the previous one.
' Every path ends by setting the Timer_Check interval, calling StampanteOff on failure and
' StampanteOn otherwise.
Imports System.IO

Partial Public Class Main
    Inherits Form

    'STAMPANTE RS232'
    Private Sub InviaCheckRS232(ByVal nRetry As Integer)
        ' CheckInCorso stays True for the whole check, including while DoEvents lets other
        ' handlers run. It is set back to False before each Exit Sub, at the end of the normal
        ' path and in the Catch.
        CheckInCorso = True
        Dim ComandoIniziale As String, NuovoSB As String
        Dim cSeparatore As String = ""
        Dim Filename As String
        Dim DataScaricoFileHEX As Date, DataStopScaricoFileHEX As Date
        Dim DurataWaitScaricoFileHEX As TimeSpan
        Dim FileEsiste As Boolean = False
        Filename = ""
        NuovoSB = ""
        Dim Y As String

        ' cSeparatore holds the folder for the marker .LOG files, not a separator: CartellaLOG if
        ' set, else CartellaRicerca, else AppPath. These lines run before the Try, so an exception
        ' here is not handled by this method's Catch.
        If CartellaLOG.Length > 0 Then
            cSeparatore = CartellaLOG
        ElseIf CartellaRicerca.Length > 0 Then
            cSeparatore = CartellaRicerca
        Else
            cSeparatore = AppPath
        End If

        ' PrimoCarattere is toggled between "" and "/" by the "06" branch below, so the text
        ' handed to CompletaSF20 is either "?/" or "/?/" after such a toggle.
        ComandoIniziale = PrimoCarattere + "?/"
        ' nRetry1 is one attempt budget shared by two kinds of restart: NAK/ERR answers to ENQ,
        ' and full restarts after the command fails. With nRetry at 1 or less there are no retries
        ' at all.
        Dim nRetry1 As Integer = nRetry
        ' Both timeouts come from TimeoutRisposta and are compared with a millisecond count. A
        ' value of 0 or less skips the timeout test, so the wait loops then end only when other
        ' code clears the flags.
        Dim Timeout_ScaricoFileHEX As Long = TimeoutRisposta
        Dim TimeoutComandoInizialeRS232 As Long = TimeoutRisposta
        Dim TimeoutScadutoComandoInizialeRS232 As Boolean = False
        Dim DifferenzaMillisecondiHEX As Long = 0
        ' During the handshake only WaitRispostaRS232 is waited on. WaitRispostaComandoRS232 stays
        ' False until the command phase raises it.
        WaitRispostaRS232 = False
        WaitRispostaComandoRS232 = False
        'Invio il check della stampante via RS232'
        CompletaSF20(ComandoIniziale)
        ' CompletaSF20 is used for its side effect: the command written later is whatever
        ' ComandoSF20 holds after the call, not the string passed in.
        ComandoIniziale = ComandoSF20

        Try

            ' ApriCOM is called only when the port is closed. An exception from it, or from any
            ' Write below, lands in the outer Catch, which reports the device as not connected.
            If Not SerialPort1.IsOpen Then
                ApriCOM()
            End If

' Ripeti1 restarts the whole exchange from the CAN/ENQ handshake. It is reached again after
' NAK/ERR to ENQ and after a failed command, each time consuming one unit of nRetry1.
Ripeti1:

            ' These resets matter because GoTo returns here carrying the elapsed time and the
            ' timeout flag of the previous attempt.
            DifferenzaMillisecondiHEX = 0
            TimeoutScadutoComandoInizialeRS232 = False

            ' Only the first byte of bCAN and of bENQ is written. The wait flag and AspettoACKNAK
            ' are raised before the ENQ byte goes out, so they are already set by the time any
            ' answer is processed.
            SerialPort1.Write(bCAN, 0, 1)
            SerialPort1.Write(bCAN, 0, 1)
            SerialPort1.Write(bCAN, 0, 1)
            WaitRispostaRS232 = True
            ' AspettoACKNAK is True only in this handshake phase; Ripeti sets it to False for the
            ' command phase.
            AspettoACKNAK = True
            ' The timeout is measured from this moment, just before ENQ is written.
            DataScaricoFileHEX = DateTime.Now
            SerialPort1.Write(bENQ, 0, 1)

            ' The shown code clears WaitRispostaRS232 only on timeout. A normal end of the loop
            ' therefore depends on code run during DoEvents, or elsewhere, clearing the flag and
            ' filling RispostaRS232.
            Do While WaitRispostaRS232
                My.Application.DoEvents()

                If Timeout_ScaricoFileHEX > 0 Then

                    DataStopScaricoFileHEX = DateTime.Now

                    DurataWaitScaricoFileHEX = DataStopScaricoFileHEX.Subtract(DataScaricoFileHEX)

                    ' Only the Minutes, Seconds and Milliseconds parts of the TimeSpan are summed,
                    ' and the Hours part is not added. For example, 1 min 2.345 s gives 60000 +
                    ' 2000 + 345 = 62345 ms.
                    DifferenzaMillisecondiHEX = DurataWaitScaricoFileHEX.Minutes * 60 * 1000 + DurataWaitScaricoFileHEX.Seconds * 1000 + DurataWaitScaricoFileHEX.Milliseconds

                    ' Clearing both flags ends the loop. Emptying RispostaRS232 makes the NAK/ERR
                    ' test below false, so the timeout flag alone decides the next step.
                    If DifferenzaMillisecondiHEX >= Timeout_ScaricoFileHEX Then
                        WaitRispostaRS232 = False
                        WaitRispostaComandoRS232 = False
                        RispostaRS232 = ""
                        TimeoutScadutoComandoInizialeRS232 = True
                    End If

                End If


            Loop

            ' NAK or ERR restarts from the CAN/ENQ step while nRetry1 > 1, using up one attempt
            ' each time; after that it is handled like a timeout.
            If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                If nRetry1 > 1 Then
                    nRetry1 -= 1
                    GoTo Ripeti1
                End If
                TimeoutScadutoComandoInizialeRS232 = True
            End If

            ' A handshake timeout is final: unlike a failed command, it is not sent back to
            ' Ripeti1. Errors while closing the port are swallowed so the not-connected handling
            ' always completes.
            If TimeoutScadutoComandoInizialeRS232 Then
                TimeoutScadutoComandoInizialeRS232 = False
                StampanteOff()
                RispostaRS232 = ""
                COMattiva = False

                Try
                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()
                    End If
                Catch ex As Exception

                End Try

                ' With CheckBox92 checked, the message is written unless the ListBox4 entry at
                ' index ListBox1.Items.Count - 1 already has the same text. This keeps repeated
                ' failed checks from adding identical lines.
                If CheckBox92.Checked Then
                    Dim FindItem As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via RS232 / VCOM" Then
                            FindItem = True
                        End If
                    End If
                    If Not FindItem Then
                        ScriviMonitor("Stampante non connessa via RS232 / VCOM")
                    End If
                End If
                CheckInCorso = False
                ' Failure paths re-enable Timer_Check with 5000 ms, so the next check is scheduled
                ' five seconds later.
                Timer_Check.Interval = 5000
                Timer_Check.Enabled = True
                Exit Sub
            End If

            ' nRetry restarts from what the handshake left in nRetry1. Example: called with 3, one
            ' NAK on ENQ gives nRetry1 = 2 and nRetry = 2. A first NAK on the command is retried;
            ' a second sends control back to Ripeti1 with nRetry1 = 1. Then any further command
            ' failure ends the check.
            nRetry = nRetry1
Ripeti:
            ' In the command phase the NAK/ERR outcome is still read from RispostaRS232. The
            ' answer text itself is read from RispostaComandoRS232 after the loop.
            AspettoACKNAK = False
            WaitRispostaRS232 = True
            WaitRispostaComandoRS232 = True
            DataScaricoFileHEX = DateTime.Now
            ' This string overload of Write encodes the text with the port's Encoding. The
            ' handshake bytes above were written as raw bytes.
            SerialPort1.Write(ComandoIniziale)

            DifferenzaMillisecondiHEX = 0
            TimeoutScadutoComandoInizialeRS232 = False

            ' Unlike the handshake loop, this one keeps waiting while either flag is set. Other
            ' code must clear both WaitRispostaRS232 and WaitRispostaComandoRS232 before the
            ' answer is accepted.
            Do While WaitRispostaRS232 Or WaitRispostaComandoRS232
                My.Application.DoEvents()

                If TimeoutComandoInizialeRS232 > 0 Then

                    DataStopScaricoFileHEX = DateTime.Now

                    DurataWaitScaricoFileHEX = DataStopScaricoFileHEX.Subtract(DataScaricoFileHEX)

                    DifferenzaMillisecondiHEX = DurataWaitScaricoFileHEX.Minutes * 60 * 1000 + DurataWaitScaricoFileHEX.Seconds * 1000 + DurataWaitScaricoFileHEX.Milliseconds

                    ' The timeout uses the same minutes-seconds-milliseconds sum as the handshake
                    ' and the same TimeoutRisposta limit.
                    If DifferenzaMillisecondiHEX >= TimeoutComandoInizialeRS232 Then
                        WaitRispostaRS232 = False
                        WaitRispostaComandoRS232 = False
                        RispostaRS232 = ""
                        TimeoutScadutoComandoInizialeRS232 = True
                    End If

                End If


            Loop
            ' NAK or ERR to the command repeats only the command at Ripeti, without a new
            ' handshake, while nRetry > 1.
            If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                If nRetry > 1 Then
                    nRetry -= 1
                    GoTo Ripeti
                End If
                TimeoutScadutoComandoInizialeRS232 = True
            End If
            ' A command timeout, or NAK/ERR after nRetry ran out, restarts from the handshake
            ' after a 100 ms pause while nRetry1 > 1. Thread.Sleep blocks the calling thread for
            ' that pause.
            If TimeoutScadutoComandoInizialeRS232 Then
                TimeoutScadutoComandoInizialeRS232 = False
                If nRetry1 > 1 Then
                    nRetry1 -= 1
                    Threading.Thread.Sleep(100)
                    GoTo Ripeti1
                Else
                    ' The device is reported not connected only once nRetry1 is used up, in the
                    ' same way as a failed handshake.
                    StampanteOff()
                    RispostaRS232 = ""
                    COMattiva = False

                    Try
                        If SerialPort1.IsOpen Then
                            SerialPort1.Close()
                        End If
                    Catch ex As Exception

                    End Try

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via RS232 / VCOM" Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante non connessa via RS232 / VCOM")
                        End If
                    End If
                    CheckInCorso = False
                    Timer_Check.Interval = 5000
                    Timer_Check.Enabled = True
                    Exit Sub
                End If

            End If


            ' ACK is sent before the answer is checked, so even an answer that is too short is
            ' acknowledged.
            SerialPort1.Write(bACK, 0, 1)
            Y = RispostaComandoRS232

            ' The fields read below reach index 7, so an answer shorter than 8 characters is
            ' handled as a lost connection rather than parsed.
            If Y.Length < 8 Then

                StampanteOff()
                RispostaRS232 = ""
                COMattiva = False

                Try
                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()
                    End If
                Catch ex As Exception

                End Try

                If CheckBox92.Checked Then
                    Dim FindItem As Boolean = False
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via RS232 / VCOM" Then
                            FindItem = True
                        End If
                    End If
                    If Not FindItem Then
                        ScriviMonitor("Stampante non connessa via RS232 / VCOM")
                    End If
                End If
                CheckInCorso = False
                Timer_Check.Interval = 5000
                Timer_Check.Enabled = True
                Exit Sub
            End If

            ' The first two characters are the status code, and characters 6 to 7 are a hex pair.
            ' For example, "00A1B2C3" gives CodiceErrore "00" and FCB_Errori "C3".
            Dim CodiceErrore As String = Y.Substring(0, 2)
            Dim FCB_Errori As String = Y.Substring(6, 2)
            Dim StatoStampante As String = ""

            ' The port is closed after every parsed answer, whatever the code; the next check
            ' reopens it through ApriCOM.
            COMattiva = False

            Try
                If SerialPort1.IsOpen Then
                    SerialPort1.Close()
                End If
            Catch ex As Exception

            End Try


            'Stampante Connessa via RS232'
            If CodiceErrore = "00" Then
                ' Messaggio is sent to the monitor only when StatoNonOK was left True by an
                ' earlier failed check. Each error branch sets just one of the four flags and
                ' clears the others. So after a paper-end check, the next "00" gives "Stampante
                ' connessa via RS232 - Carta OK!".
                Dim Messaggio As String = "Stampante connessa via RS232"
                Dim MessaggioStato As Boolean = False

                'Inserisco il messaggio nel monitor solo se lo stato era precedentemente non OK  
                If StatoNonOK Then
                    MessaggioStato = True
                    If FineCarta Then Messaggio += " - Carta OK!"
                    If SportelloAperto Then Messaggio += " - Sportello OK!"
                    If DisplayDisconnesso Then Messaggio += " - Display OK!"
                    If ErroGraveStampante Then Messaggio += " - Risolto Errore!"
                End If

                ' A "00" answer resets every status flag and the four audio counters, so the next
                ' error is detected as a change from zero.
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

                ' Each marker file is removed only when its option equals 1. A single Try covers
                ' all four deletions, so a failure on one skips the deletions after it.
                Try
                    If FileFineCarta = 1 Then
                        Filename = cSeparatore + "\Fine_Carta.LOG"
                        FileEsiste = File.Exists(Filename)

                        If FileEsiste Then
                            File.Delete(Filename)
                        End If

                    End If
                    If FileSportello = 1 Then
                        Filename = cSeparatore + "\Sportello_Aperto.LOG"
                        FileEsiste = File.Exists(Filename)
                        If FileEsiste Then
                            File.Delete(Filename)
                        End If
                    End If
                    If FileDisplay = 1 Then
                        Filename = cSeparatore + "\Display_Non_OK.LOG"
                        FileEsiste = File.Exists(Filename)
                        If FileEsiste Then
                            File.Delete(Filename)
                        End If
                    End If
                    If FileErroGrave = 1 Then
                        Filename = cSeparatore + "\Errore_Grave.LOG"
                        FileEsiste = File.Exists(Filename)
                        If FileEsiste Then
                            File.Delete(Filename)
                        End If
                    End If

                Catch ex As Exception

                End Try

                ' This applies only to models whose name contains RT30 in any case, with
                ' FileFineCarta at 1. The hex pair at characters 3 to 4 is reduced by 128, 64, 32
                ' and 16, which leaves the low four bits. Valore >= 8 therefore tests bit 3. For
                ' example, "1B" = 27 becomes 11 (set), and "C3" = 195 becomes 3 (not set).
                If Modello.ToUpper.Contains("RT30") Then
                    If FileFineCarta = 1 Then
                        Try
                            Dim Codice As String = Y.Substring(3, 2)
                            Dim Valore As Integer

                            Valore = Convert.ToInt32(Codice, 16)
                            If Valore >= 128 Then
                                Valore = Valore - 128
                            End If
                            If Valore >= 64 Then
                                Valore = Valore - 64
                            End If
                            If Valore >= 32 Then
                                Valore = Valore - 32
                            End If
                            If Valore >= 16 Then
                                Valore = Valore - 16
                            End If

                            Filename = cSeparatore + "\Quasi_Fine_Carta.LOG"
                            FileEsiste = File.Exists(Filename)

                            ' When the bit is set, Quasi_Fine_Carta.LOG is created only if absent,
                            ' so it keeps the time of first detection. When the bit is clear, the
                            ' file is deleted. Any parse or file error here is swallowed.
                            If Valore >= 8 Then
                                If Not FileEsiste Then
                                    ' The stamp is day/month/year hour:minute:second, with each
                                    ' part except the year padded to two digits; for example, a
                                    ' day of 5 becomes "05" and an hour of 9 becomes "09".
                                    NuovoSB = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Month.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Year.ToString.Trim + " " + DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Second.ToString.Trim.PadLeft(2, "0")
                                    Using QuasiFineCartaWriter As New StreamWriter(Filename)
                                        QuasiFineCartaWriter.WriteLine(NuovoSB + " - QUASI FINE CARTA")
                                        QuasiFineCartaWriter.Close()
                                    End Using
                                End If
                            Else
                                If FileEsiste Then
                                    File.Delete(Filename)
                                End If
                            End If


                        Catch ex As Exception

                        End Try
                    End If
                End If

                ' The recovery message needs both the monitor option and a previous not-OK state.
                If CheckBox92.Checked And MessaggioStato Then
                    ScriviMonitor(Messaggio)
                End If

                ' This runs when Modello is empty or ModelloNewFW is True. The same low-four-bit
                ' reduction is applied, and bit 3 marks the inactive period. This Convert.ToInt32
                ' has no local Try, so a non-hex FCB_Errori goes to the outer Catch and the check
                ' ends as not connected.
                If Modello.Length = 0 Or (Modello.Length > 0 And ModelloNewFW) Then
                    Dim Valore As Integer = 0
                    Valore = Convert.ToInt32(FCB_Errori, 16)
                    If Valore >= 128 Then
                        Valore = Valore - 128
                    End If
                    If Valore >= 64 Then
                        Valore = Valore - 64
                    End If
                    If Valore >= 32 Then
                        Valore = Valore - 32
                    End If
                    If Valore >= 16 Then
                        Valore = Valore - 16
                    End If


                    If Valore >= 8 Then

                        ' TimeWaitPI is set only here. The "78", "70" and "A7" codes below mark
                        ' the inactive period without touching it.
                        RTinPeriodoInattivo = True
                        TimeWaitPI = 10000

                        If CheckBox92.Checked Then
                            ' MessaggioStato is reused as a duplicate marker and becomes True only
                            ' if the latest entry is already the inactive-period text. ScriviLog
                            ' is called on every such check when LOGattivoPIavvio and
                            ' OrCompattoVerboso > 0, whether or not the monitor line was new.
                            MessaggioStato = False
                            If ListBox1.Items.Count > 0 Then
                                If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!" Then
                                    MessaggioStato = True
                                End If
                            End If
                            If Not MessaggioStato Then
                                ScriviMonitor("Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!")
                            End If

                            If LOGattivoPIavvio And OrCompattoVerboso > 0 Then
                                ScriviLog(1, "     Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!", "", 2)
                            End If

                        End If

                        ' With CheckBox92 checked, the balloon and sound accompany only a newly
                        ' written monitor line. With it unchecked, MessaggioStato keeps its
                        ' earlier value, so they appear unless this "00" followed a not-OK state.
                        ' The balloon shows for 10000 ms, and any failure is swallowed.
                        If Not MessaggioStato And FumettoAttivo = 1 Then
                            Try
                                NotifyIcon1.Visible = True
                                NotifyIcon1.BalloonTipText = "RT IN PERIODO INATTIVO..."
                                NotifyIcon1.ShowBalloonTip(10000)
                                'AUDIO E FUMETTO PERIODO INATTIVO'
                                If Not BloccaAudio Then
                                    My.Computer.Audio.Play(AppPath + "\audio\PERIODO INATTIVO.wav")
                                End If
                            Catch ex As Exception

                            End Try
                        End If

                    End If
                End If

            Else
                ' After "A5" Me.Close runs Main_FormClosing, which ends the program (End), so
                ' nothing after it runs.
                If CodiceErrore = "A5" Then
                    ' Unless BloccaAudio is set, AVVISO.wav plays while the modal MsgBox is open
                    ' and is stopped once the box is dismissed.
                    If Not BloccaAudio Then
                        My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    End If

                    MsgBox("ATTENZIONE!! Collegamento non disponibile! Il dispositivo RT risulta essere non Censito o Ceduto. L'applicazione telreRio sarà chiusa.", MsgBoxStyle.Exclamation, "Avviso")

                    If Not BloccaAudio Then
                        My.Computer.Audio.Stop()
                    End If

                    Me.Close()
                End If

                ' "1A" changes no flag and continues to StampanteOn like a connected state. The
                ' literal codes are tested before cPaperEnd, cSpoOpen and cDispNok, so an equal
                ' literal earlier in the chain takes precedence.
                If CodiceErrore = "1A" Then
                    'Scontrino aperto - riepilogo di cassa'

                ElseIf CodiceErrore = "78" Or CodiceErrore = "70" Or CodiceErrore = "A7" Then
                    ' These codes only raise RTinPeriodoInattivo and the monitor line; the other
                    ' status flags keep their values.
                    RTinPeriodoInattivo = True

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!" Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!")
                        End If
                    End If

                ElseIf CodiceErrore = cPaperEnd Then
                    'Fine carta'
                    FineCarta = True
                    ' Paper end sets its own flag and clears the other three, and StatoNonOK makes
                    ' the next "00" report the recovery.
                    SportelloAperto = False
                    ErroGraveStampante = False
                    DisplayDisconnesso = False
                    StatoNonOK = True

                    ' Fine_Carta.LOG is created only if absent, so an existing file keeps its
                    ' first timestamp. The other three marker kinds are then deleted, leaving only
                    ' this branch's marker among the enabled kinds.
                    If FileFineCarta = 1 Then
                        Filename = cSeparatore + "\Fine_Carta.LOG"
                        FileEsiste = File.Exists(Filename)
                        If Not FileEsiste Then
                            Try
                                NuovoSB = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Month.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Year.ToString.Trim + " " + DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Second.ToString.Trim.PadLeft(2, "0")
                                Using FineCartaWriter As New StreamWriter(Filename)
                                    FineCartaWriter.WriteLine(NuovoSB + " - FINE CARTA")
                                    FineCartaWriter.Close()
                                End Using
                            Catch ex As Exception

                            End Try
                        End If
                    End If

                    Try

                        If FileSportello = 1 Then
                            Filename = cSeparatore + "\Sportello_Aperto.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If
                        If FileDisplay = 1 Then
                            Filename = cSeparatore + "\Display_Non_OK.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If
                        If FileErroGrave = 1 Then
                            Filename = cSeparatore + "\Errore_Grave.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Fine Carta!" Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante connessa RS232 / VCOM - Fine Carta!")
                        End If
                    End If

                ElseIf CodiceErrore = cSpoOpen Then
                    'Sportello stampante aperto'
                    SportelloAperto = True
                    ' An open cover follows the paper-end pattern: its own flag, its own marker
                    ' created if absent, and the other three markers deleted.
                    FineCarta = False
                    ErroGraveStampante = False
                    DisplayDisconnesso = False
                    StatoNonOK = True

                    If FileSportello = 1 Then
                        Filename = cSeparatore + "\Sportello_Aperto.LOG"
                        FileEsiste = File.Exists(Filename)
                        If Not FileEsiste Then
                            Try
                                NuovoSB = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Month.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Year.ToString.Trim + " " + DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Second.ToString.Trim.PadLeft(2, "0")
                                Using SportelloApertoWriter As New StreamWriter(Filename)
                                    SportelloApertoWriter.WriteLine(NuovoSB + " - SPORTELLO APERTO")
                                    SportelloApertoWriter.Close()
                                End Using
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    Try
                        If FileFineCarta = 1 Then
                            Filename = cSeparatore + "\Fine_Carta.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If
                        If FileDisplay = 1 Then
                            Filename = cSeparatore + "\Display_Non_OK.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If

                        If FileErroGrave = 1 Then
                            Filename = cSeparatore + "\Errore_Grave.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Sportello Stampante aperto!" Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante connessa RS232 / VCOM - Sportello Stampante aperto!")
                        End If
                    End If

                ElseIf CodiceErrore = cDispNok Then
                    'Display non connesso'
                    DisplayDisconnesso = True
                    ' A disconnected display follows the same pattern, with Display_Non_OK.LOG as
                    ' its marker.
                    FineCarta = False
                    SportelloAperto = False
                    ErroGraveStampante = False
                    StatoNonOK = True

                    If FileDisplay = 1 Then
                        Filename = cSeparatore + "\Display_Non_OK.LOG"
                        FileEsiste = File.Exists(Filename)
                        If Not FileEsiste Then
                            Try
                                NuovoSB = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Month.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Year.ToString.Trim + " " + DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Second.ToString.Trim.PadLeft(2, "0")

                                Using DisplayApertoWriter As New StreamWriter(Filename)
                                    DisplayApertoWriter.WriteLine(NuovoSB + " - DISPLAY DISCONNESSO")
                                    DisplayApertoWriter.Close()
                                End Using
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    Try
                        If FileFineCarta = 1 Then
                            Filename = cSeparatore + "\Fine_Carta.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If
                        If FileSportello = 1 Then
                            Filename = cSeparatore + "\Sportello_Aperto.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If

                        If FileErroGrave = 1 Then
                            Filename = cSeparatore + "\Errore_Grave.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Display disconnesso!" Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante connessa RS232 / VCOM - Display disconnesso!")
                        End If
                    End If

                ElseIf CodiceErrore = "2A" Or CodiceErrore = "2B" Or CodiceErrore = "2D" Or CodiceErrore = "2E" Or _
                        CodiceErrore = "2F" Or CodiceErrore = "30" Or CodiceErrore = "31" Or CodiceErrore = "32" Or _
                            CodiceErrore = "3C" Or CodiceErrore = "57" Or CodiceErrore = "58" Or CodiceErrore = "59" Or _
                             CodiceErrore = "5A" Then
                    'Errore grave'
                    ErroGraveStampante = True
                    ' Each code in the condition above sets the severe-error state, and the same
                    ' marker pattern uses Errore_Grave.LOG.
                    FineCarta = False
                    SportelloAperto = False
                    DisplayDisconnesso = False
                    StatoNonOK = True

                    ' Each text carries the code's decimal value: hex "2A" is 42, "3C" is 60 and
                    ' "5A" is 90. StatoStampante is filled only when FileErroGrave is 1, which is
                    ' the only case that uses it.
                    If FileErroGrave = 1 Then
                        If CodiceErrore = "2A" Then
                            StatoStampante = "Codice Errore 42: Tastiera scollegata"
                        ElseIf CodiceErrore = "2B" Then
                            StatoStampante = "Codice Errore 43: Problema Batteria Tampone"
                        ElseIf CodiceErrore = "2D" Then
                            StatoStampante = "Codice Errore 45: Errore Taglierina"
                        ElseIf CodiceErrore = "2E" Then
                            StatoStampante = "Codice Errore 46: Stampante scollegata"
                        ElseIf CodiceErrore = "2F" Then
                            StatoStampante = "Codice Errore 47: Stampante surriscaldata"
                        ElseIf CodiceErrore = "30" Then
                            StatoStampante = "Codice Errore 48: Memoria Fiscale scollegata"
                        ElseIf CodiceErrore = "31" Then
                            StatoStampante = "Codice Errore 49: Errore Fatale"
                        ElseIf CodiceErrore = "32" Then
                            StatoStampante = "Codice Errore 50: Jumper inseriti"
                        ElseIf CodiceErrore = "3C" Then
                            StatoStampante = "Codice Errore 60: Memoria Fiscale esaurita"
                        ElseIf CodiceErrore = "57" Then
                            StatoStampante = "Codice Errore 87: SD piena"
                        ElseIf CodiceErrore = "58" Then
                            StatoStampante = "Codice Errore 88: SD vecchia"
                        ElseIf CodiceErrore = "59" Then
                            StatoStampante = "Codice Errore 89: SD oltre i limiti"
                        ElseIf CodiceErrore = "5A" Then
                            StatoStampante = "Codice Errore 90: Fiscal COMM problem"
                        End If

                        Filename = cSeparatore + "\Errore_Grave.LOG"
                        FileEsiste = File.Exists(Filename)
                        ' If Errore_Grave.LOG already exists from an earlier severe code, it is
                        ' kept and the new code's text is not recorded.
                        If Not FileEsiste Then

                            Try
                                NuovoSB = DateTime.Now.Day.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Month.ToString.Trim.PadLeft(2, "0") + "/" + DateTime.Now.Year.ToString.Trim + " " + DateTime.Now.Hour.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Minute.ToString.Trim.PadLeft(2, "0") + ":" + DateTime.Now.Second.ToString.Trim.PadLeft(2, "0")
                                Using ErroreGraveWriter As New StreamWriter(Filename)
                                    ErroreGraveWriter.WriteLine(NuovoSB + " - " + StatoStampante)
                                    ErroreGraveWriter.Close()
                                End Using
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    Try
                        If FileFineCarta = 1 Then
                            Filename = cSeparatore + "\Fine_Carta.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If
                        If FileSportello = 1 Then
                            Filename = cSeparatore + "\Sportello_Aperto.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If

                        If FileDisplay = 1 Then
                            Filename = cSeparatore + "\Display_Non_OK.LOG"
                            FileEsiste = File.Exists(Filename)
                            If FileEsiste Then
                                File.Delete(Filename)
                            End If
                        End If


                    Catch ex As Exception

                    End Try

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Errore grave, richiesto intervento tecnico." Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante connessa RS232 / VCOM - Errore grave, richiesto intervento tecnico.")
                        End If
                    End If
                ElseIf CodiceErrore = "06" And Not RichiestaDatiIniziali Then
                    'SF20 Errato'

                    If PrimoCarattere = "" Then
                        ' "06" outside RichiestaDatiIniziali switches the prefix, so the next
                        ' check builds the command the other way. This check still ends as not
                        ' connected with a 5 s re-check. When RichiestaDatiIniziali is True, "06"
                        ' falls through to the Else below.
                        PrimoCarattere = "/"
                    Else
                        PrimoCarattere = ""
                    End If

                    StampanteOff()
                    RispostaRS232 = ""
                    COMattiva = False

                    Try
                        If SerialPort1.IsOpen Then
                            SerialPort1.Close()
                        End If
                    Catch ex As Exception

                    End Try

                    If CheckBox92.Checked Then
                        Dim FindItem As Boolean = False
                        If ListBox1.Items.Count > 0 Then
                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via RS232 / VCOM" Then
                                FindItem = True
                            End If
                        End If
                        If Not FindItem Then
                            ScriviMonitor("Stampante non connessa via RS232 / VCOM")
                        End If
                    End If
                    CheckInCorso = False
                    Timer_Check.Interval = 5000
                    Timer_Check.Enabled = True
                    Exit Sub
                Else
                    ' Any other code sets ErroreStampante and still reaches StampanteOn. Only a
                    ' later "00" clears ErroreStampante.
                    ErroreStampante = True
                End If
            End If


            ' Every answer that gets this far, including error codes, calls StampanteOn. The
            ' connected line is skipped during an inactive period.
            StampanteOn()
            If CheckBox92.Checked Then
                If Not RTinPeriodoInattivo Then
                    Dim FindItem As Boolean = False
                    Dim FindPosition As Integer = 0
                    Dim Tchar As String = ""
                    If ListBox1.Items.Count > 0 Then
                        Tchar = ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim
                        ' InStr with CompareMethod.Text is a case-insensitive substring test. The
                        ' status lines such as "Stampante connessa RS232 / VCOM - Fine Carta!"
                        ' lack "via", so they do not suppress this message.
                        FindPosition = InStr(1, Tchar, "Stampante connessa via RS232 / VCOM", CompareMethod.Text)
                        If FindPosition > 0 Then
                            FindItem = True
                        End If
                    End If
                    If Not FindItem Then
                        ScriviMonitor("Stampante connessa via RS232 / VCOM")
                    End If
                End If
            End If
            CheckInCorso = False
            ' A successful check sets the interval to 2000 ms, or 5000 ms while
            ' RichiestaDatiIniziali is True. Enabled is not changed here, whereas the failure
            ' paths set it to True.
            If Not RichiestaDatiIniziali Then
                Timer_Check.Interval = 2000
            Else
                Timer_Check.Interval = 5000
            End If

        Catch Ex As Exception
            ' Any exception raised inside the Try, such as from ApriCOM, a Write or an unhandled
            ' hex parse, ends here. The check is reported as not connected and retried in 5 s.
            StampanteOff()
            RispostaRS232 = ""
            COMattiva = False

            If CheckBox92.Checked Then
                Dim FindItem As Boolean = False
                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via RS232 / VCOM" Then
                        FindItem = True
                    End If
                End If
                If Not FindItem Then
                    ScriviMonitor("Stampante non connessa via RS232 / VCOM")
                End If
            End If
            CheckInCorso = False
            Timer_Check.Interval = 5000
            Timer_Check.Enabled = True
        End Try

    End Sub


End Class
