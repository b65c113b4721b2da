' Runs one status check of a fiscal printer over TCP/IP. It sends a status command, waits for a
' framed reply and reads a two-character result code and a status byte from it. It then updates
' the form's shared fault flags, marker log files, monitor list, tray balloon and sounds. Control
' moves between labelled sections with GoTo. Every exit clears CheckInCorso and sets
' Timer_Check.Interval, so a timer can schedule the next check. Every failure path ends in
' StampanteNonConnessa.
Imports System.IO

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' nRetry is the total number of attempts when a reply times out: 3 gives up to three sends,
    ''' and 1 or less gives one. Only a timeout is retried. A write or read exception, or a closed
    ''' connection, goes straight to closing the link.
    ''' </summary>
    Private Sub InviaCheckTCP_DCR(nRetry As Integer)

        ' Stays True for the whole call and is set back to False at both exits, FineRTWR and
        ' StampanteNonConnessa.
        CheckInCorso = True

        Dim CartellaSalvataggio As String = ""
        Dim FileName As String = ""
        Dim fileReader As BinaryReader
        Dim fileWriter As BinaryWriter
        Dim bytes As Byte()
        Dim bFile As String = ""
        Dim Data As String = ""
        Dim Resto As String = ""
        Dim Stato As String = ""
        Dim Testo As String
        Dim bOK As Boolean = False
        Dim rOK As String = ""
        Dim bExecuted As Boolean = False
        Dim bErr As Boolean = False
        Dim bAbort As Boolean = False
        Dim bFtp As Boolean = False
        Dim Errore As Boolean = False

        fileWriter = Nothing
        fileReader = Nothing

        ' In VB the bound is the upper index, so the buffer holds 513 bytes per read; longer
        ' replies build up across reads in result.
        bytes = New Byte(512) {}

        Dim bDone As Boolean
        Dim nDone As Long = 0
        Dim nTimeOut As Long
        Dim nTimePassed As Long
        Dim result As String
        Dim strHex As String
        Dim binText As Byte()
        Dim index As Integer = 0
        Dim nPos As Integer

        result = ""
        FileName = ""
        strHex = ""
        bDone = False
        nTimeOut = 0
        nTimePassed = 0

        Dim sComando As String = ""
        Dim sRisposta As String = ""
        Dim sCommand As String

        Dim nSeq As Integer

        ' Folder for the fault marker files: CartellaLOG if set, otherwise CartellaRicerca,
        ' otherwise AppPath.
        If CartellaLOG.Length > 0 Then
            CartellaSalvataggio = CartellaLOG
        Else
            If CartellaRicerca.Length > 0 Then
                CartellaSalvataggio = CartellaRicerca
            Else
                CartellaSalvataggio = AppPath
            End If
        End If

        ' CompletaSF20 leaves its output in ComandoSF20, so that field must be read after the
        ' call. PrimoCarattere is the prefix that the "06" branch toggles.
        sCommand = PrimoCarattere & "?/"
        CompletaSF20(sCommand)
        sCommand = ComandoSF20

        ' Tries to open the link once if it is down. If ServizioTCPattivo is still False
        ' afterwards, the close path runs and the printer is reported as not connected.
        If ServizioTCPattivo = False Then
            ApriTCPIP()
        End If
        If ServizioTCPattivo = False Then
            GoTo ChiudiTCPIPDCR
        End If

        Dim tErrorWriteRead As Boolean = False

        tErrorWriteRead = False
        Try

            ' Both wrappers share netstream, so writes and reads go through the same socket stream
            ' that ApriTCPIP left open.
            fileWriter = New BinaryWriter(netstream)
            fileReader = New BinaryReader(netstream)

        Catch err As Exception

            tErrorWriteRead = True

        End Try

        If tErrorWriteRead = True Then
            GoTo StampanteNonConnessa
        End If

        ' Each pass is one attempt: send the command, then poll for a reply until the ETX arrives
        ' or 5000 ms pass. State from the last attempt is reset first.
        Do

            bDone = False
            ' Timeout in milliseconds, counted in the 10 ms sleep steps below rather than by the
            ' clock, so time spent in reads is not counted.
            nTimeOut = 5000
            nTimePassed = 0
            sRisposta = ""
            result = ""

            Try

                If netstream.CanWrite Then

                    ' The command is encoded with the system default ANSI code page, the same
                    ' encoding used to decode the reply.
                    binText = System.Text.Encoding.Default.GetBytes(sCommand)
                    fileWriter.Write(binText, 0, binText.Length)

                Else

                    tErrorWriteRead = True

                End If

                If tErrorWriteRead = False Then

                    If netstream.CanRead Then

                        While bDone = False

                            ' Reads only when bytes are waiting, so Read does not block; otherwise
                            ' it falls through to the sleep and timeout step.
                            If netstream.DataAvailable Then
                                nDone = fileReader.Read(bytes, 0, bytes.Length)
                                ' Zero bytes after DataAvailable means the peer closed the
                                ' connection, so the link is torn down instead of retried.
                                If nDone = 0 Then
                                    GoTo ChiudiTCPIPDCR
                                End If

                                ' Chunks are joined until an ETX is seen, so a reply split across
                                ' several reads is handled.
                                result = result & System.Text.Encoding.Default.GetString(bytes, 0, nDone)
                                sRisposta = result

                                ' ChrW(3) is ETX, the end of the frame. Nothing is parsed until it
                                ' arrives.
                                If sRisposta.Contains(ChrW(3)) Then
                                    nSeq = sRisposta.Length
                                    ' A frame of fewer than 8 characters, counted with any STX and
                                    ' ETX, is treated as no printer rather than parsed.
                                    If nSeq < 8 Then
                                        GoTo StampanteNonConnessa
                                    End If
                                    ' Drops everything up to and including the STX (ChrW(2)). If
                                    ' there is no STX, the text is kept from its start.
                                    index = sRisposta.IndexOf(ChrW(2))
                                    If index > -1 Then
                                        sRisposta = sRisposta.Substring(index + 1)
                                    End If

                                    ' Removes the last three characters, which end with the ETX.
                                    ' The first two characters left are the result code. For a
                                    ' trimmed payload of "0012342C", the code is "00" and the
                                    ' status is "2C".
                                    sRisposta = sRisposta.Substring(0, sRisposta.Length - 3)
                                    sComando = sRisposta.Substring(0, 2)
                                    ' Any code other than "00" is handled by the code table in
                                    ' VerificaStato instead of the status byte.
                                    If sComando <> "00" Then
                                        GoTo VerificaStato
                                    End If

                                    Resto = ""

                                    ' Characters 6 and 7 of the trimmed payload are the printer
                                    ' status as two hex digits, decoded after StampanteConnessa.
                                    Stato = sRisposta.Substring(6, 2) 'Stato stampante

                                    GoTo StampanteConnessa
                                End If
                            End If

                            ' Poll step: each sleep adds 10 ms, so the 5000 ms timeout is about
                            ' 500 polls with no full frame.
                            System.Threading.Thread.Sleep(10)
                            nTimePassed += 10
                            If nTimePassed >= nTimeOut Then
                                bDone = True
                            End If

                        End While

                    End If

                End If

            Catch err As Exception

                tErrorWriteRead = True

            End Try

            ' An exception, or a stream that cannot be written, closes netstream and client1 and
            ' marks the service down. ChiudiTCPIPDCR then falls through to StampanteNonConnessa.
            If tErrorWriteRead = True Then
                GoTo ChiudiTCPIPDCR
            End If

            ' bDone True means the attempt timed out. It is retried after 100 ms while attempts
            ' remain; otherwise the loop ends and the printer is reported as not connected.
            If bDone = True Then
                If nRetry > 1 Then
                    nRetry -= 1
                    System.Threading.Thread.Sleep(100)
                Else
                    Exit Do
                End If
            Else
                GoTo StampanteConnessa
            End If

        Loop

        ' Reached only when every attempt timed out.
        GoTo StampanteNonConnessa

' Success path: a "00" reply arrived. The recovery text lists each fault flag that was set before
' this check.
StampanteConnessa:

        Testo = "Stampante connessa via TCPIP"
        Dim sMsg As Boolean = False
        ' sMsg marks that a fault was pending before this reply, so the recovery text is worth
        ' showing.
        If StatoNonOK = True Then
            sMsg = True
            If FineCarta = True Then
                Testo = Testo & " - Carta OK!"
            End If
            If SportelloAperto = True Then
                Testo = Testo & " - Sportello OK!"
            End If
            If DisplayDisconnesso = True Then
                Testo = Testo & " - Display OK!"
            End If
            If ErroGraveStampante = True Then
                Testo = Testo & " - Risolto Errore!"
            End If
        End If

        ' A good reply clears every fault flag and audio counter, so the next fault is reported
        ' again as new.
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

        ' Deletes each enabled marker file, because no fault is present any more. A failed delete
        ' is ignored so the check can finish.
        Try

            If FileFineCarta = 1 Then
                bFile = CartellaSalvataggio & "\" & "Fine_Carta" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = True Then
                    File.Delete(bFile)
                End If
            End If
            If FileSportello = 1 Then
                bFile = CartellaSalvataggio & "\" & "Sportello_Aperto" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = True Then
                    File.Delete(bFile)
                End If
            End If
            If FileDisplay = 1 Then
                bFile = CartellaSalvataggio & "\" & "Display_Non_OK" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = True Then
                    File.Delete(bFile)
                End If
            End If
            If FileErroGrave = 1 Then
                bFile = CartellaSalvataggio & "\" & "Errore_Grave" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = True Then
                    File.Delete(bFile)
                End If
            End If

        Catch err As Exception

        End Try

        ' The recovery message is written only when the monitor option is on and a fault was
        ' pending.
        If CheckBox92.Checked = True And sMsg = True Then ScriviMonitor(Testo)

        bAbort = False

        Dim x As Integer = 0
        Dim sf As Integer = 0

        ' Stato is hex, so "2C" becomes 44. The steps below subtract 128, 64, 32 and 16 when
        ' present: 44 becomes 12, which is at least 8, so bit 3 (value 8) is set.
        sf = Convert.ToInt32(Stato, 16)

        If sf >= 128 Then
            sf = sf - 128
        End If

        If sf >= 64 Then
            sf = sf - 64
        End If

        If sf >= 32 Then
            sf = sf - 32
        End If

        If sf >= 16 Then
            sf = sf - 16
        End If

        If sf >= 8 Then
            ' Bit 3 means inactive period only when no model is set or ModelloNewFW is True. For
            ' other models the bit is ignored.
            If Modello.Length = 0 Or (Modello.Length > 0 And ModelloNewFW) Then
                RTinPeriodoInattivo = True
                ' TimeWaitPI is set to 10000 each time the inactive state is detected here.
                TimeWaitPI = 10000
                If CheckBox92.Checked = True Then
                    sMsg = False
                    ' Compares the message with the ListBox4 entry at index ListBox1.Items.Count -
                    ' 1 and skips ScriviMonitor if they match, so a repeated check does not add
                    ' the same line again. The same test is used for every monitor message below.
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa TCPIP - RT in PERIODO INATTIVO!" Then
                            sMsg = True
                        End If
                    End If
                    If sMsg = False Then
                        ScriviMonitor("Stampante DCR connessa TCPIP - RT in PERIODO INATTIVO!")
                    End If
                    If LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Stampante DCR connessa TCPIP - RT in PERIODO INATTIVO!", "", 2)
                    End If
                End If
                ' If CheckBox92 is unchecked, sMsg keeps its earlier value from the recovery test,
                ' so a pending recovery also suppresses the balloon and sound. Errors from the
                ' balloon or the sound file are ignored.
                If sMsg = False And FumettoAttivo = 1 Then
                    Try
                        NotifyIcon1.Visible = True
                        NotifyIcon1.BalloonTipText = "RT IN PERIODO INATTIVO..."
                        NotifyIcon1.ShowBalloonTip(10000)
                        If BloccaAudio = False Then
                            My.Computer.Audio.Play(AppPath & "\audio\" & "PERIODO" & " " & "INATTIVO" & ".wav")
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

        ' Skips VerificaStato and goes to the shared success tail.
        GoTo FineRTWR

' Handles non-"00" result codes. Codes "78", "70", "A7", the three constants, and the listed
' severe codes set state; "06" without a pending initial-data request toggles the prefix; "1A"
' changes nothing; any other code sets ErroreStampante.
VerificaStato:

        ' "A5" plays a warning, shows a blocking message box and closes the form. The method then
        ' keeps running through the checks below.
        If sComando = "A5" Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\" & "AVVISO" & ".wav")
            End If
            MsgBox("ATTENZIONE!! Collegamento non disponibile! Il dispositivo RT risulta essere non Censito o Ceduto. L'applicazione telreRio sarà chiusa.", vbExclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            Me.Close()
        End If

        ' "1A" leaves all fault flags as they are and goes straight to the success tail.
        If sComando = "1A" Then
            GoTo FineRTWR
        End If

        ' These three codes mean inactive period regardless of model, unlike the status-byte test,
        ' which depends on the model.
        If sComando = "78" Or sComando = "70" Or sComando = "A7" Then

            RTinPeriodoInattivo = True

            If CheckBox92.Checked = True Then
                sMsg = False

                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa via TCPIP - RT in PERIODO INATTIVO!" Then
                        sMsg = True
                    End If
                End If
                If sMsg = False Then
                    ScriviMonitor("Stampante DCR connessa via TCPIP - RT in PERIODO INATTIVO!")
                End If
            End If
        ElseIf sComando = cPaperEnd Then

            ' Each fault branch sets only its own flag and clears the other three, so at most one
            ' of FineCarta, SportelloAperto, DisplayDisconnesso and ErroGraveStampante is True.
            ' StatoNonOK lets the next good reply report the recovery.
            FineCarta = True
            SportelloAperto = False
            ErroGraveStampante = False
            DisplayDisconnesso = False
            StatoNonOK = True

            ' The marker file is created only if it does not exist, so it keeps the time the fault
            ' was first seen rather than the latest check.
            If FileFineCarta = 1 Then
                bFile = CartellaSalvataggio & "\" & "Fine_Carta" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = False Then
                    Try
                        ' Timestamp is day/month/year hour:minute:second, each part padded to two
                        ' digits except the four-digit year.
                        Data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                        Using sw As New StreamWriter(bFile)
                            sw.WriteLine(Data & " - FINE CARTA")
                            sw.Close()
                        End Using 'StreamWriter
                    Catch err As Exception
                    End Try
                End If
            End If
            ' Deletes the other enabled markers, so the folder reflects only the current fault.
            ' The other fault branches mirror this.
            Try
                If FileSportello = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Sportello_Aperto" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileDisplay = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Display_Non_OK" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileErroGrave = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Errore_Grave" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
            Catch err As Exception
            End Try
            ' Adds the monitor line only when the same text is not already the compared entry.
            If CheckBox92.Checked = True Then
                sMsg = False

                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa via TCPIP - Fine Carta!" Then
                        sMsg = True
                    End If
                End If
                If sMsg = False Then
                    ScriviMonitor("Stampante DCR connessa via TCPIP - Fine Carta!")
                End If
            End If

        ElseIf sComando = cSpoOpen Then

            ' Door-open branch, handled like paper-end with its own marker file and message.
            SportelloAperto = True
            FineCarta = False
            ErroGraveStampante = False
            DisplayDisconnesso = False
            StatoNonOK = True
            If FileSportello = 1 Then
                bFile = CartellaSalvataggio & "\" & "Sportello_Aperto" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = False Then
                    Try
                        Data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                        Using sw As New StreamWriter(bFile)
                            sw.WriteLine(Data & " - SPORTELLO APERTO")
                            sw.Close()
                        End Using 'StreamWriter
                    Catch err As Exception
                    End Try
                End If
            End If
            Try
                If FileFineCarta = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Fine_Carta" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileDisplay = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Display_Non_OK" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileErroGrave = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Errore_Grave" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
            Catch err As Exception
            End Try
            If CheckBox92.Checked = True Then
                sMsg = False

                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa via TCPIP - Sportello Stampante aperto!" Then
                        sMsg = True
                    End If
                End If
                If sMsg = False Then
                    ScriviMonitor("Stampante DCR connessa via TCPIP - Sportello Stampante aperto!")
                End If
            End If

        ElseIf sComando = cDispNok Then
            ' Display-disconnected branch, handled the same way with Display_Non_OK.LOG.
            DisplayDisconnesso = True
            FineCarta = False
            SportelloAperto = False
            ErroGraveStampante = False
            StatoNonOK = True
            If FileDisplay = 1 Then
                bFile = CartellaSalvataggio & "\" & "Display_Non_OK" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = False Then
                    Try
                        Data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                        Using sw As New StreamWriter(bFile)
                            sw.WriteLine(Data & " - DISPLAY DISCONNESSO")
                            sw.Close()
                        End Using 'StreamWriter
                    Catch err As Exception
                    End Try
                End If
            End If
            Try
                If FileFineCarta = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Fine_Carta" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileSportello = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Sportello_Aperto" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileErroGrave = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Errore_Grave" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
            Catch err As Exception
            End Try
            If CheckBox92.Checked = True Then
                sMsg = False

                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa via TCPIP - Display disconnesso!" Then
                        sMsg = True
                    End If
                End If
                If sMsg = False Then
                    ScriviMonitor("Stampante DCR connessa via TCPIP - Display disconnesso!")
                End If
            End If

        ElseIf sComando = "2A" _
            Or sComando = "2B" _
            Or sComando = "2D" _
            Or sComando = "2E" _
            Or sComando = "2F" _
            Or sComando = "30" _
            Or sComando = "31" _
            Or sComando = "32" _
            Or sComando = "3C" _
            Or sComando = "57" _
            Or sComando = "58" _
            Or sComando = "59" _
            Or sComando = "5A" Then

            ' Severe hardware and fiscal-memory codes share one flag and one marker file. The text
            ' written is chosen per code.
            ErroGraveStampante = True
            FineCarta = False
            SportelloAperto = False
            DisplayDisconnesso = False
            StatoNonOK = True
            If FileErroGrave = 1 Then
                ' The code is hex and the message shows its decimal value: "2A" is 42, "3C" is 60,
                ' "5A" is 90.
                If sComando = "2A" Then
                    Resto = "Codice Errore 42: Tastiera scollegata"
                ElseIf sComando = "2B" Then
                    Resto = "Codice Errore 43: Problema Batteria Tampone"
                ElseIf sComando = "2D" Then
                    Resto = "Codice Errore 45: Errore Taglierina"
                ElseIf sComando = "2E" Then
                    Resto = "Codice Errore 46: Stampante scollegata"
                ElseIf sComando = "2F" Then
                    Resto = "Codice Errore 47: Stampante surriscaldata"
                ElseIf sComando = "30" Then
                    Resto = "Codice Errore 48: Memoria Fiscale scollegata"
                ElseIf sComando = "31" Then
                    Resto = "Codice Errore 49: Errore Fatale"
                ElseIf sComando = "32" Then
                    Resto = "Codice Errore 50: Jumper inseriti"
                ElseIf sComando = "3C" Then
                    Resto = "Codice Errore 60: Memoria Fiscale esaurita"
                ElseIf sComando = "57" Then
                    Resto = "Codice Errore 87: SD piena"
                ElseIf sComando = "58" Then
                    Resto = "Codice Errore 88: SD vecchia"
                ElseIf sComando = "59" Then
                    Resto = "Codice Errore 89: SD oltre i limiti"
                ElseIf sComando = "5A" Then
                    Resto = "Codice Errore 90: Fiscal COMM problem"
                End If
                ' Errore_Grave.LOG keeps only the first severe error's text. A different severe
                ' code later does not overwrite it while the file exists.
                bFile = CartellaSalvataggio & "\" & "Errore_Grave" & ".LOG"
                bExecuted = File.Exists(bFile)
                If bExecuted = False Then
                    Try
                        Data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                        Using sw As New StreamWriter(bFile)
                            sw.WriteLine(Data & " - " & Resto)
                            sw.Close()
                        End Using 'StreamWriter
                    Catch err As Exception
                    End Try
                End If
            End If
            Try
                If FileFineCarta = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Fine_Carta" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileSportello = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Sportello_Aperto" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
                If FileDisplay = 1 Then
                    bFile = CartellaSalvataggio & "\" & "Display_Non_OK" & ".LOG"
                    bExecuted = File.Exists(bFile)
                    If bExecuted = True Then
                        File.Delete(bFile)
                    End If
                End If
            Catch err As Exception
            End Try
            If CheckBox92.Checked = True Then
                sMsg = False

                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR connessa via TCPIP - Errore grave, richiesto intervento tecnico." Then
                        sMsg = True
                    End If
                End If
                If sMsg = False Then
                    ScriviMonitor("Stampante DCR connessa via TCPIP - Errore grave, richiesto intervento tecnico.")
                End If
            End If

        ElseIf sComando = "06" And RichiestaDatiIniziali = False Then
            ' Toggles PrimoCarattere between "" and "/", so the next check, 3000 ms later, sends
            ' the other prefix. This attempt is reported as not connected.
            If PrimoCarattere = "" Then
                PrimoCarattere = "/"
            Else
                PrimoCarattere = ""
            End If
            GoTo StampanteNonConnessa
        Else
            ' Any code not listed above sets ErroreStampante but still ends on the success path.
            ErroreStampante = True
        End If

' Shared success tail for "00", "1A", the fault codes and unknown codes. The printer counts as
' reachable even when it reports a fault.
FineRTWR:

        ' StampanteOn pairs with StampanteOff in the failure path.
        StampanteOn()

        If CheckBox92.Checked = True Then
            If RTinPeriodoInattivo = False Then
                sMsg = False
                Dim Posizione As Integer = 0
                Dim Stringa As String = ""
                If ListBox1.Items.Count > 0 Then
                    Stringa = ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim
                    ' InStr with CompareMethod.Text ignores case. The entry only needs to contain
                    ' the base text, so any of the longer "connessa via TCPIP" messages also
                    ' suppresses this line.
                    Posizione = InStr(1, Stringa, "Stampante DCR connessa via TCPIP", CompareMethod.Text)
                    If Posizione > 0 Then
                        sMsg = True
                    End If
                End If
                If sMsg = False Then
                    ScriviMonitor("Stampante DCR connessa via TCPIP")
                End If
            End If
        End If

        ' Cleared before the timer interval changes, so the next tick can start another check.
        CheckInCorso = False

        ' Next check in 1000 ms normally, or 5000 ms while RichiestaDatiIniziali is True. This
        ' path does not change Timer_Check.Enabled.
        If RichiestaDatiIniziali = False Then
            Timer_Check.Interval = 1000
        Else
            Timer_Check.Interval = 5000
        End If

        Exit Sub

' Reached on I/O failure, a closed connection or no TCP service. It marks the service down so the
' next call reopens it, ignores close errors, and falls into StampanteNonConnessa.
ChiudiTCPIPDCR:

        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception

        End Try

' Failure tail, also reached directly on a short frame, an all-timeout loop, a writer setup error
' or the prefix toggle.
StampanteNonConnessa:

        StampanteOff()

        ' Clears RispostaTCP, the last TCP reply kept on the form.
        RispostaTCP = ""

        If CheckBox92.Checked = True Then
            sMsg = False

            If ListBox1.Items.Count > 0 Then
                If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante DCR non connessa via TCPIP" Then
                    sMsg = True
                End If
            End If
            If sMsg = False Then
                ScriviMonitor("Stampante DCR non connessa via TCPIP")
            End If
        End If

        CheckInCorso = False

        ' After a failure the next check comes 3000 ms later, and the timer is enabled again.
        Timer_Check.Interval = 3000
        Timer_Check.Enabled = True

    End Sub

End Class
