' Polls a printer device (the "RT") over a shared TCP stream: InviaCheckTCP sends a status query,
' waits for the reply and turns its leading two-character code into the form's printer-state
' flags, marker .LOG files, monitor list entries, balloon tips and sounds. The connection is
' shared through ServizioTCPattivo, netstream and client1; this method calls ApriTCPIP to reopen
' the link when it is down and closes both objects itself after a socket failure. CheckInCorso is
' raised for the duration of a check and lowered on both normal exit paths, and both paths also
' set Timer_Check.Interval, so the timer paces the next call. Flags such as StatoNonOK carry state
' from one call to the next, so a later good reply can report which fault cleared.
Imports System.Xml.XPath
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports itextsharp.text.pdf
Imports itextsharp.text
Imports System.Text
Imports System.Drawing.Printing


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' nRetry is how many times the query may be sent when no reply arrives within the timeout. For
    ''' example, 3 allows up to three sends of about 5 s each, with 100 ms pauses between them; 1 or
    ''' less allows a single send.
    ''' </summary>
    Private Sub InviaCheckTCP(nRetry As Integer)
        ' Stays True until the method reaches Uscita1 or the end of riprovaTCPIP, both of which
        ' reset it.
        CheckInCorso = True

        Dim BWriter As BinaryWriter = Nothing
        Dim BReader As BinaryReader = Nothing
        ' Buffer(512) declares 513 bytes. Each read takes at most that many, and the text is
        ' appended to dataIN until a whole reply is there.
        Dim Buffer(512) As Byte

        Dim CartellaM As String = ""
        Dim Percorso As String = ""
        Dim FileExists As Boolean = False
        Dim ErrorTCP As Boolean = False
        Percorso = ""

        Dim StringaTx As String
        Dim StringaRx As String = "", StringaSpazio As String = "", StringaRisultato As String = "", StringaTestMsg As String = ""
        Dim lenin As Long = 0
        Dim dataIN As String = ""
        Dim ContatoreBytes As Integer
        Dim StatoOperativo As String = ""
        Dim TimeOutPos As Long = 0
        Dim TimerPos As Long = 0
        Dim StatoRT As String
        Dim FlagFlush As Boolean = False
        Dim Trovato As Boolean

        ' Marker .LOG files go to CartellaLOG if it is set, otherwise to CartellaRicerca,
        ' otherwise to the application folder.
        If CartellaLOG.Length > 0 Then
            CartellaM = CartellaLOG
        Else
            If CartellaRicerca.Length > 0 Then
                CartellaM = CartellaRicerca
            Else
                CartellaM = AppPath
            End If
        End If

        ' PrimoCarattere is toggled by a "06" reply further down, so the query alternates between
        ' "?/" and "/?/" from one check to the next.
        StringaTx = PrimoCarattere & "?" & "/"

        ' A link marked down is reopened here. If it is still down, the method goes straight to
        ' the failure path, which closes the stream and marks the printer off.
        If ServizioTCPattivo = False Then
            ApriTCPIP()
        End If

        If ServizioTCPattivo = False Then
            GoTo EventoErroreTcp
        End If
        ErrorTCP = False

        ' New reader and writer wrappers are built around the shared netstream on each call.
        Try
            BWriter = New BinaryWriter(netstream)
            BReader = New BinaryReader(netstream)

        Catch ex As Exception
            ErrorTCP = True
        End Try

        If ErrorTCP = True Then
            GoTo riprovaTCPIP
        End If

        Do While True
            FlagFlush = False
            ' The 5000 ms budget is consumed only by the 10 ms sleeps taken while no data is
            ' waiting, so time spent reading is not counted against it.
            TimeOutPos = 5000
            TimerPos = 0
            dataIN = ""
            StringaRx = ""
            Try
                If netstream.CanWrite Then
                    ' Encoding.Default is used both here and when decoding the reply, so each
                    ' character maps to the same bytes in both directions.
                    Dim SendBytes As Byte() = System.Text.Encoding.Default.GetBytes(StringaTx)
                    BWriter.Write(SendBytes, 0, SendBytes.Length)
                Else
                    ErrorTCP = True
                End If
                If ErrorTCP = False Then
                    If netstream.CanRead Then

                        Do While Not FlagFlush
                            If netstream.DataAvailable Then

                                lenin = BReader.Read(Buffer, 0, Buffer.Length)
                                ' A read of zero bytes while data was flagged as available is
                                ' handled as a socket failure: the stream and client are closed
                                ' and the service is marked inactive.
                                If lenin = 0 Then
                                    GoTo EventoErroreTcp
                                End If
                                dataIN = dataIN & System.Text.Encoding.Default.GetString(Buffer, 0, CInt(lenin))
                                StringaRx = dataIN

                                ContatoreBytes = StringaRx.Length

                                ' Fewer than 8 characters so far means the reply is still
                                ' arriving, so the loop keeps reading and appending until the
                                ' reply is complete or the timeout expires.
                                If ContatoreBytes < 8 Then
                                    Continue Do
                                End If

                                ' The first two characters are the status code. "00" is a good
                                ' reply; any other code is taken to RispostaNonOK with
                                ' StringaTestMsg still holding it.
                                StringaTestMsg = StringaRx.Substring(0, 2)

                                If Not StringaTestMsg = "00" Then GoTo RispostaNonOK

                                StringaRisultato = ""

                                ' Characters 6 and 7 hold the operating state as a hexadecimal
                                ' byte, which RispostaOK decodes. The length check above
                                ' guarantees at least 8 characters are present.
                                StatoOperativo = StringaRx.Substring(6, 2)

                                GoTo RispostaOK
                            Else
                                System.Threading.Thread.Sleep(10)
                                TimerPos = TimerPos + 10
                                If TimerPos >= TimeOutPos Then FlagFlush = True
                            End If
                        Loop

                    End If
                End If

            Catch ex As Exception
                ErrorTCP = True
            End Try
            If ErrorTCP = True Then
                GoTo EventoErroreTcp
            End If

            ' FlagFlush means the 5 s wait ran out. While retries remain, the same query is sent
            ' again; after the last one the loop ends and control goes to riprovaTCPIP.
            If FlagFlush Then
                If nRetry > 1 Then
                    nRetry = nRetry - 1
                    System.Threading.Thread.Sleep(100)
                    Continue Do
                End If
                Exit Do
            Else
                ' Reached without a timeout only when the stream could not be read, because the
                ' polling loop was then skipped.
                GoTo RispostaOK
            End If
        Loop
        GoTo riprovaTCPIP

' Reached for a "00" reply. Any fault recorded by an earlier call is now reported as cleared, and
' all fault state is reset.
RispostaOK:
        'qui entro se POS  risponde

        StatoRT = "Stampante connessa via TCPIP"
        Trovato = False

        ' StatoNonOK was set by an earlier non-"00" reply. Trovato marks this recovery, and one
        ' note is appended for each fault flag that was still set.
        If StatoNonOK = True Then
            Trovato = True

            If FineCarta = True Then
                StatoRT = StatoRT & " - Carta OK!"
            End If
            If SportelloAperto = True Then
                StatoRT = StatoRT & " - Sportello OK!"
            End If

            If DisplayDisconnesso = True Then
                StatoRT = StatoRT & " - Display OK!"
            End If
            If ErroGraveStampante = True Then
                StatoRT = StatoRT & " - Risolto Errore!"
            End If
        End If
        ' A "00" reply means no fault, so every fault flag and audio counter is cleared before the
        ' marker files are removed.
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
        ' Removing a marker file is how a cleared fault shows up on disk. Failures to delete are
        ' ignored, so the check carries on.
        Try
            If FileFineCarta = 1 Then
                Percorso = CartellaM & "\Fine_Carta.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists Then
                    File.Delete(Percorso)
                End If
            End If

            If FileSportello = 1 Then
                Percorso = CartellaM & "\Sportello_Aperto.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists Then
                    File.Delete(Percorso)
                End If
            End If

            If FileDisplay = 1 Then
                Percorso = CartellaM & "\Display_Non_OK.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists Then
                    File.Delete(Percorso)
                End If
            End If

            If FileErroGrave = 1 Then
                Percorso = CartellaM & "\Errore_Grave.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists Then
                    File.Delete(Percorso)
                End If
            End If

        Catch ex As Exception

        End Try

        ' For RT30 models only, characters 3 and 4 hold a second hexadecimal byte whose bit 3
        ' drives the Quasi_Fine_Carta.LOG marker.
        If Modello.ToUpper.Contains("RT30") Then
            If FileFineCarta = 1 Then
                Try
                    Dim app As String = StringaRx.Substring(3, 2)
                    Dim decValue As Integer = Convert.ToInt32(app, 16)
                    ' These subtractions keep the low four bits of a two-digit hex value (0 to
                    ' 255), and the test for 8 or more then checks bit 3. For example, "2C" = 44
                    ' becomes 12, so the marker is written; "25" = 37 becomes 5, so any existing
                    ' marker is deleted.
                    If decValue >= 128 Then
                        decValue = decValue - 128
                    End If
                    If decValue >= 64 Then
                        decValue = decValue - 64
                    End If
                    If decValue >= 32 Then
                        decValue = decValue - 32
                    End If
                    If decValue >= 16 Then
                        decValue = decValue - 16
                    End If
                    Percorso = CartellaM & "\Quasi_Fine_Carta.LOG"
                    FileExists = File.Exists(Percorso)
                    If decValue >= 8 Then
                        ' The file is written only when it is absent, so its timestamp keeps the
                        ' time the condition was first seen.
                        If FileExists = False Then

                            ' Builds a timestamp as day/month/year hour:minute:second. Every part
                            ' except the year is zero-padded to two digits.
                            Dim DataTime(0 To 10) As String
                            DataTime(0) = (DateTime.Now.Day.ToString).Trim.PadLeft(2, "0")
                            DataTime(1) = "/"
                            DataTime(2) = (DateTime.Now.Month.ToString).Trim.PadLeft(2, "0")
                            DataTime(3) = "/"
                            DataTime(4) = (DateTime.Now.Year.ToString).Trim
                            DataTime(5) = " "
                            DataTime(6) = (DateTime.Now.Hour.ToString).Trim.PadLeft(2, "0")
                            DataTime(7) = ":"
                            DataTime(8) = (DateTime.Now.Minute.ToString).Trim.PadLeft(2, "0")
                            DataTime(9) = ":"
                            DataTime(10) = (DateTime.Now.Second.ToString).Trim.PadLeft(2, "0")
                            StringaSpazio = String.Concat(DataTime)

                            Using writer As StreamWriter = New StreamWriter(Percorso)

                                writer.WriteLine(StringaSpazio & " - QUASI FINE CARTA")
                                writer.Close()
                            End Using

                        End If
                    Else
                        If FileExists Then
                            File.Delete(Percorso)
                        End If
                    End If

                Catch ex As Exception

                End Try
            End If

        End If

        ' The monitor gets the "connected" text with its recovery notes only when this reply
        ' cleared a fault from an earlier call.
        If CheckBox92.Checked And Trovato Then ScriviMonitor(StatoRT)


        Dim ValoreStatoRT As Integer = 0
        ' The operating-state byte goes through the same low-four-bit reduction and bit-3 test.
        ' For example, "1A" = 26 becomes 10 and counts as an inactive period, while "07" does not.
        ValoreStatoRT = Convert.ToInt32(StatoOperativo, 16)
        If ValoreStatoRT >= 128 Then
            ValoreStatoRT = ValoreStatoRT - 128
        End If
        If ValoreStatoRT >= 64 Then
            ValoreStatoRT = ValoreStatoRT - 64
        End If
        If ValoreStatoRT >= 32 Then
            ValoreStatoRT = ValoreStatoRT - 32
        End If
        If ValoreStatoRT >= 16 Then
            ValoreStatoRT = ValoreStatoRT - 16
        End If

        If ValoreStatoRT >= 8 Then

            ' The inactive-period state is only recorded when no model is configured or the
            ' configured model has the new firmware.
            If (Modello.Length = 0) Or (Modello.Length > 0 And ModelloNewFW) Then

                RTinPeriodoInattivo = True
                TimeWaitPI = 10000

                If CheckBox92.Checked Then

                    Trovato = False
                    ' To avoid duplicates, the message is compared with the ListBox4 item at index
                    ' ListBox1.Items.Count - 1 and written only when it differs. This message
                    ' omits "via", unlike the one written for the "78"/"70"/"A7" codes below.
                    If ListBox1.Items.Count > 0 Then
                        If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa TCPIP - RT in PERIODO INATTIVO!" Then
                            Trovato = True
                        End If
                    End If
                    If Trovato = False Then
                        ScriviMonitor("Stampante connessa TCPIP - RT in PERIODO INATTIVO!")
                    End If
                    ' The log line is written only when LOGattivoPIavvio is set and
                    ' OrCompattoVerboso is above zero.
                    If LOGattivoPIavvio And OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Stampante connessa TCPIP - RT in PERIODO INATTIVO!", "", 2)
                    End If
                End If

                ' When CheckBox92 is unchecked, Trovato still holds its value from the recovery
                ' check above, so the balloon and sound appear only if no earlier fault was being
                ' cleared. When it is checked, they are suppressed if the message was already the
                ' last entry.
                If Trovato = False And FumettoAttivo = 1 Then
                    Try
                        NotifyIcon1.Visible = True
                        NotifyIcon1.BalloonTipText = "RT IN PERIODO INATTIVO..."
                        NotifyIcon1.ShowBalloonTip(10000)
                        If BloccaAudio = False Then
                            My.Computer.Audio.Play(AppPath & "\audio\PERIODO INATTIVO.wav")
                        End If

                    Catch ex As Exception

                    End Try
                End If


            End If


        End If

        GoTo Uscita1


RispostaNonOK:

        ' "A5" warns the user and closes the form. Close does not leave this method, so execution
        ' continues into the chain below, where "A5" matches no branch and reaches the final Else
        ' before Uscita1.
        If StringaTestMsg = "A5" Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If

            MsgBox("ATTENZIONE!! Collegamento non disponibile! Il dispositivo RT risulta essere non Censito o Ceduto. " &
            "L'applicazione telreRio sarà chiusa.", vbExclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            Close()
        End If

        ' "1A" leaves every flag as it is. The inactive-period codes set RTinPeriodoInattivo,
        ' which later stops Uscita1 from writing the generic connected message.
        If StringaTestMsg = "1A" Then

            'non fa niente
        ElseIf StringaTestMsg = "78" Or StringaTestMsg = "70" Or StringaTestMsg = "A7" Then
            'periodo inattivo
            RTinPeriodoInattivo = True

            If CheckBox92.Checked Then
                Trovato = False
                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via TCPIP - RT in PERIODO INATTIVO!" Then
                        Trovato = True
                    End If
                End If
                If Trovato = False Then
                    ScriviMonitor("Stampante connessa via TCPIP - RT in PERIODO INATTIVO!")
                End If

            End If


        ElseIf StringaTestMsg = cPaperEnd Then
            ' Each fault branch sets its own flag, clears the other three and sets StatoNonOK, so
            ' the next "00" reply reports this fault as cleared.
            FineCarta = True
            SportelloAperto = False
            ErroGraveStampante = False
            DisplayDisconnesso = False
            StatoNonOK = True
            If FileFineCarta = 1 Then
                Percorso = CartellaM & "\Fine_Carta.LOG"
                FileExists = File.Exists(Percorso)
                ' The marker is created only when absent, so repeated polls during the same fault
                ' keep the first timestamp.
                If FileExists = False Then
                    Try
                        Dim DataTime(0 To 10) As String
                        DataTime(0) = (DateTime.Now.Day.ToString).Trim.PadLeft(2, "0")
                        DataTime(1) = "/"
                        DataTime(2) = (DateTime.Now.Month.ToString).Trim.PadLeft(2, "0")
                        DataTime(3) = "/"
                        DataTime(4) = (DateTime.Now.Year.ToString).Trim
                        DataTime(5) = " "
                        DataTime(6) = (DateTime.Now.Hour.ToString).Trim.PadLeft(2, "0")
                        DataTime(7) = ":"
                        DataTime(8) = (DateTime.Now.Minute.ToString).Trim.PadLeft(2, "0")
                        DataTime(9) = ":"
                        DataTime(10) = (DateTime.Now.Second.ToString).Trim.PadLeft(2, "0")
                        StringaSpazio = String.Concat(DataTime)
                        Using writer As StreamWriter = New StreamWriter(Percorso)

                            writer.WriteLine(StringaSpazio & " - FINE CARTA")
                            writer.Close()
                        End Using

                    Catch ex As Exception

                    End Try
                End If
            End If
            ' The markers for the other three faults are deleted, so only the current fault's
            ' marker is left among these four files.
            Try
                If FileSportello = 1 Then
                    Percorso = CartellaM & "\Sportello_Aperto.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileDisplay = 1 Then
                    Percorso = CartellaM & "\Display_Non_OK.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileErroGrave = 1 Then
                    Percorso = CartellaM & "\Errore_Grave.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

            Catch ex As Exception

            End Try

            ' The same duplicate check as above, so a fault that persists across polls is written
            ' to the monitor only once in a row.
            If CheckBox92.Checked Then
                Trovato = False
                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via TCPIP - Fine Carta!" Then
                        Trovato = True
                    End If
                End If
                If Trovato = False Then
                    ScriviMonitor("Stampante connessa via TCPIP - Fine Carta!")
                End If
            End If

        ElseIf StringaTestMsg = cSpoOpen Then
            ' The open-door case follows the same pattern as the paper-end case: an exclusive
            ' flag, its own marker file, and the other three markers removed.
            SportelloAperto = True
            FineCarta = False
            ErroGraveStampante = False
            DisplayDisconnesso = False
            StatoNonOK = True
            If FileSportello = 1 Then
                Percorso = CartellaM & "\Sportello_Aperto.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists = False Then
                    Try
                        Dim DataTime(0 To 10) As String
                        DataTime(0) = (DateTime.Now.Day.ToString).Trim.PadLeft(2, "0")
                        DataTime(1) = "/"
                        DataTime(2) = (DateTime.Now.Month.ToString).Trim.PadLeft(2, "0")
                        DataTime(3) = "/"
                        DataTime(4) = (DateTime.Now.Year.ToString).Trim
                        DataTime(5) = " "
                        DataTime(6) = (DateTime.Now.Hour.ToString).Trim.PadLeft(2, "0")
                        DataTime(7) = ":"
                        DataTime(8) = (DateTime.Now.Minute.ToString).Trim.PadLeft(2, "0")
                        DataTime(9) = ":"
                        DataTime(10) = (DateTime.Now.Second.ToString).Trim.PadLeft(2, "0")
                        StringaSpazio = String.Concat(DataTime)
                        Using writer As StreamWriter = New StreamWriter(Percorso)

                            writer.WriteLine(StringaSpazio & " - SPORTELLO APERTO")
                            writer.Close()
                        End Using

                    Catch ex As Exception

                    End Try
                End If
            End If

            Try
                If FileFineCarta = 1 Then
                    Percorso = CartellaM & "\Fine_Carta.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileDisplay = 1 Then
                    Percorso = CartellaM & "\Display_Non_OK.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileErroGrave = 1 Then
                    Percorso = CartellaM & "\Errore_Grave.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

            Catch ex As Exception

            End Try

            If CheckBox92.Checked Then
                Trovato = False
                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via TCPIP - Sportello Stampante aperto!" Then
                        Trovato = True
                    End If
                End If
                If Trovato = False Then
                    ScriviMonitor("Stampante connessa via TCPIP - Sportello Stampante aperto!")
                End If
            End If

        ElseIf StringaTestMsg = cDispNok Then
            ' The display-disconnected case follows the same pattern, with the Display_Non_OK.LOG
            ' marker.
            DisplayDisconnesso = True
            FineCarta = False
            SportelloAperto = False
            ErroGraveStampante = False
            StatoNonOK = True
            If FileDisplay = 1 Then
                Percorso = CartellaM & "\Display_Non_OK.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists = False Then
                    Try
                        Dim DataTime(0 To 10) As String
                        DataTime(0) = (DateTime.Now.Day.ToString).Trim.PadLeft(2, "0")
                        DataTime(1) = "/"
                        DataTime(2) = (DateTime.Now.Month.ToString).Trim.PadLeft(2, "0")
                        DataTime(3) = "/"
                        DataTime(4) = (DateTime.Now.Year.ToString).Trim
                        DataTime(5) = " "
                        DataTime(6) = (DateTime.Now.Hour.ToString).Trim.PadLeft(2, "0")
                        DataTime(7) = ":"
                        DataTime(8) = (DateTime.Now.Minute.ToString).Trim.PadLeft(2, "0")
                        DataTime(9) = ":"
                        DataTime(10) = (DateTime.Now.Second.ToString).Trim.PadLeft(2, "0")
                        StringaSpazio = String.Concat(DataTime)
                        Using writer As StreamWriter = New StreamWriter(Percorso)

                            writer.WriteLine(StringaSpazio & " - DISPLAY DISCONNESSO")
                            writer.Close()
                        End Using

                    Catch ex As Exception

                    End Try
                End If
            End If
            Try
                If FileFineCarta = 1 Then
                    Percorso = CartellaM & "\Fine_Carta.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileSportello = 1 Then
                    Percorso = CartellaM & "\Sportello_Aperto.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileErroGrave = 1 Then
                    Percorso = CartellaM & "\Errore_Grave.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

            Catch ex As Exception

            End Try

            If CheckBox92.Checked Then
                Trovato = False
                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via TCPIP - Display disconnesso!" Then
                        Trovato = True
                    End If
                End If
                If Trovato = False Then
                    ScriviMonitor("Stampante connessa via TCPIP - Display disconnesso!")
                End If
            End If

        ElseIf StringaTestMsg = "2A" Or StringaTestMsg = "2B" Or StringaTestMsg = "2D" Or StringaTestMsg = "2E" Or StringaTestMsg = "2F" Or StringaTestMsg = "30" Or StringaTestMsg = "31" Or
             StringaTestMsg = "32" Or StringaTestMsg = "3C" Or StringaTestMsg = "57" Or StringaTestMsg = "58" Or StringaTestMsg = "59" Or StringaTestMsg = "5A" Then

            ' Each of these codes counts as one grave error. The message quotes the hex code in
            ' decimal, for example "2F" = 47 or "3C" = 60.
            ErroGraveStampante = True
            FineCarta = False
            SportelloAperto = False
            DisplayDisconnesso = False
            StatoNonOK = True
            If FileErroGrave = 1 Then
                If StringaTestMsg = "2A" Then
                    StringaRisultato = "Codice Errore 42: Tastiera scollegata"
                ElseIf StringaTestMsg = "2B" Then
                    StringaRisultato = "Codice Errore 43: Problema Batteria Tampone"
                ElseIf StringaTestMsg = "2D" Then
                    StringaRisultato = "Codice Errore 45: Errore Taglierina"
                ElseIf StringaTestMsg = "2E" Then
                    StringaRisultato = "Codice Errore 46: Stampante scollegata"
                ElseIf StringaTestMsg = "2F" Then
                    StringaRisultato = "Codice Errore 47: Stampante surriscaldata"
                ElseIf StringaTestMsg = "30" Then
                    StringaRisultato = "Codice Errore 48: Memoria Fiscale scollegata"
                ElseIf StringaTestMsg = "31" Then
                    StringaRisultato = "Codice Errore 49: Errore Fatale"
                ElseIf StringaTestMsg = "32" Then
                    StringaRisultato = "Codice Errore 50: Jumper inseriti"
                ElseIf StringaTestMsg = "3C" Then
                    StringaRisultato = "Codice Errore 60: Memoria Fiscale esaurita"
                ElseIf StringaTestMsg = "57" Then
                    StringaRisultato = "Codice Errore 87: SD piena"
                ElseIf StringaTestMsg = "58" Then
                    StringaRisultato = "Codice Errore 88: SD vecchia"
                ElseIf StringaTestMsg = "59" Then
                    StringaRisultato = "Codice Errore 89: SD oltre i limiti"
                ElseIf StringaTestMsg = "5A" Then
                    StringaRisultato = "Codice Errore 90: Fiscal COMM problem"

                End If
                ' Only the first grave error's text is kept. While Errore_Grave.LOG exists, a
                ' different grave code does not overwrite it.
                Percorso = CartellaM & "\Errore_Grave.LOG"
                FileExists = File.Exists(Percorso)
                If FileExists = False Then
                    Try
                        Dim DataTime(0 To 10) As String
                        DataTime(0) = (DateTime.Now.Day.ToString).Trim.PadLeft(2, "0")
                        DataTime(1) = "/"
                        DataTime(2) = (DateTime.Now.Month.ToString).Trim.PadLeft(2, "0")
                        DataTime(3) = "/"
                        DataTime(4) = (DateTime.Now.Year.ToString).Trim
                        DataTime(5) = " "
                        DataTime(6) = (DateTime.Now.Hour.ToString).Trim.PadLeft(2, "0")
                        DataTime(7) = ":"
                        DataTime(8) = (DateTime.Now.Minute.ToString).Trim.PadLeft(2, "0")
                        DataTime(9) = ":"
                        DataTime(10) = (DateTime.Now.Second.ToString).Trim.PadLeft(2, "0")
                        StringaSpazio = String.Concat(DataTime)
                        Using writer As StreamWriter = New StreamWriter(Percorso)
                            writer.WriteLine(StringaSpazio & " - " & StringaRisultato)
                            writer.Close()
                        End Using

                    Catch ex As Exception

                    End Try
                End If

            End If
            ' A grave error removes the paper, door and display markers, leaving only its own
            ' marker among these four files.
            Try
                If FileFineCarta = 1 Then
                    Percorso = CartellaM & "\Fine_Carta.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileSportello = 1 Then
                    Percorso = CartellaM & "\Sportello_Aperto.LOG"
                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

                If FileDisplay = 1 Then
                    Percorso = CartellaM & "\Display_Non_OK.LOG"

                    FileExists = File.Exists(Percorso)
                    If FileExists Then
                        File.Delete(Percorso)
                    End If
                End If

            Catch ex As Exception

            End Try

            If CheckBox92.Checked Then
                Trovato = False
                If ListBox1.Items.Count > 0 Then
                    If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via TCPIP - Errore grave, richiesto intervento tecnico." Then
                        Trovato = True
                    End If
                End If
                If Trovato = False Then
                    ScriviMonitor("Stampante connessa via TCPIP - Errore grave, richiesto intervento tecnico.")
                End If
            End If

        ElseIf StringaTestMsg = "06" And RichiestaDatiIniziali = False Then
            ' A "06" reply outside the initial data request switches the query prefix between
            ' empty and "/", so the next check sends the other form.
            If PrimoCarattere = "" Then
                PrimoCarattere = "/"
            Else
                PrimoCarattere = ""
            End If
            ' The printer is marked off and the check is retried in 3 s with the other prefix. The
            ' connection stays open.
            GoTo riprovaTCPIP
        Else
            ' Any other code only sets ErroreStampante and still passes through Uscita1, so the
            ' printer is marked on.
            ErroreStampante = True

        End If

Uscita1:

        ' Every reply except a "06" prefix toggle ends here, whether it was "00" or a fault code,
        ' so the printer is marked on.
        StampanteOn()


        If CheckBox92.Checked Then
            If Not RTinPeriodoInattivo Then
                Trovato = False
                Dim Pos As Integer = 0
                Dim Stringa As String = ""
                If ListBox1.Items.Count > 0 Then

                    Stringa = ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim
                    ' InStr with text comparison ignores case. All the "via TCPIP" fault messages
                    ' contain this phrase, so the generic line is added only when the last entry
                    ' is something else, such as "Stampante non connessa via TCPIP".
                    Pos = InStr(1, Stringa, "Stampante connessa via TCPIP", CompareMethod.Text)
                    If Pos > 0 Then Trovato = True
                End If
                If Trovato = False Then
                    ScriviMonitor("Stampante connessa via TCPIP")
                End If
            End If
        End If
        CheckInCorso = False
        ' Checks run every 1 s normally and every 5 s while the initial data request is pending.
        If RichiestaDatiIniziali = False Then
            Timer_Check.Interval = 1000
        Else
            Timer_Check.Interval = 5000
        End If
        Exit Sub


EventoErroreTcp:
        ' Marking the service inactive makes the next call reopen the link through ApriTCPIP.
        ' Errors while closing are ignored, and execution falls through to riprovaTCPIP.
        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception

        End Try

' Reached on a timeout with no retries left, when the wrappers cannot be
' created, or on the "06" prefix toggle. In these cases the connection stays open. EventoErroreTcp
' also falls through to here.
riprovaTCPIP:

        ' The printer is marked off and RispostaTCP is cleared for both socket failures and plain
        ' timeouts.
        StampanteOff()
        RispostaTCP = ""
        If CheckBox92.Checked Then
            Trovato = False

            If ListBox1.Items.Count > 0 Then

                ' The same last-entry comparison keeps repeated failed checks from adding the "not
                ' connected" line more than once in a row.
                If ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim = "Stampante non connessa via TCPIP" Then
                    Trovato = True
                End If
            End If
            If Trovato = False Then
                ScriviMonitor("Stampante non connessa via TCPIP")
            End If
        End If
        CheckInCorso = False
        ' After a failure the next check runs in 3 s. The timer is re-enabled explicitly here,
        ' which the success path does not do.
        Timer_Check.Interval = 3000
        Timer_Check.Enabled = True

    End Sub


End Class
