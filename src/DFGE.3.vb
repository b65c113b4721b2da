' Carries out a framed command-and-reply exchange on SerialPort1 and hosts the search controls of
' the DFGE form. InviaSingleRS232 frames a command through CompletaSF20, writes a handshake and
' then the frame, and spins on Application.DoEvents until SerialPort1_DataReceived clears the
' WaitRisposta flags or 45 seconds pass. The two methods share state only through the RS232 fields
' declared below. The radio-button handlers switch which search inputs are usable, with linit
' guarding against re-entry. Button77_Click validates those inputs, runs the matching search
' routine and lists the returned lines.
Imports System.Threading

Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Re-entry guard: while True, the radio-button handlers return at once, so control changes
    ''' made by code do not rerun their enable/disable logic.
    ''' </summary>
    Private linit As Boolean

    ''' <summary>
    ''' Two-digit checksum text last computed by CompletaSF20.
    ''' </summary>
    Private CKbyte As String
    ''' <summary>
    ''' Single-character replies that SerialPort1_DataReceived compares the receive buffer against.
    ''' </summary>
    Private cACK As String
    Private cNAK As String
    Private cENQ As String
    Private cCAN As String

    ''' <summary>
    ''' True during the handshake phase of InviaSingleRS232; it makes the receive handler classify
    ''' the whole buffer as ACK, NAK or ERR instead of waiting for a framed reply.
    ''' </summary>
    Private AspettoACKNAK As Boolean
    ''' <summary>
    ''' Upper bound for the closure number accepted by Button77_Click in the closure search.
    ''' </summary>
    Private ChiusuraMax As Integer

    ''' <summary>
    ''' CRLF-separated text that Button77_Click shows line by line in the list view.
    ''' </summary>
    Private Bufferdati As String

    ''' <summary>
    ''' When True, Button77_Click shows nothing after a search.
    ''' </summary>
    Private lErrore As Boolean

    ''' <summary>
    ''' Accumulates text across DataReceived events until a reply ending in character 3 is present.
    ''' </summary>
    Private RXbufferRS232 As String
    ''' <summary>
    ''' Handshake outcome: "ACK", "NAK", "ERR", or empty after a handshake timeout.
    ''' </summary>
    Private RispostaRS232 As String
    ''' <summary>
    ''' Payload of the last framed reply, with the leading character, two checksum characters and
    ''' final character 3 removed; its first two characters are the return code.
    ''' </summary>
    Private RispostaComandoRS232 As String
    ''' <summary>
    ''' Set by InviaSingleRS232 before each write and cleared by the receive handler or by the
    ''' timeout; the sender busy-waits on them while the handler, on the port's event thread, clears
    ''' them.
    ''' </summary>
    Private WaitRispostaRS232 As Boolean
    Private WaitRispostaComandoRS232 As Boolean

    ''' <summary>
    ''' Returns True only when the device answers "00" to the original command, with the whole reply
    ''' payload left in RispostaSingleCMD. Other outcomes return False with RispostaSingleCMD empty
    ''' or holding the failing return code; an empty command returns False at once without touching
    ''' RispostaSingleCMD.
    ''' </summary>
    Private Function InviaSingleRS232(ByVal cComando As String) As Boolean
        Dim conta_ack As Integer = 0
        Dim lRipeti As Boolean = False
        Dim lSecondoGiro As Boolean
        Dim nConta As Long
        Dim TimeOutAck As Long
        Dim endTimeOut, startTimeOut As Long
        Dim startTime As DateTime
        Dim endTime As DateTime
        Dim elapsedTime As TimeSpan
        Dim lTImeOut As Boolean
        ' Unframed original command, restored after a status query or a retry so the next pass
        ' frames it afresh.
        Dim ComandoRipetuto As String
        Dim numsec As Integer
        Dim num_tentativi_nak As Integer
        Dim nMaxTentativiCMD As Integer
        Dim conta_nak As Integer
        Dim conta_errata As Integer
        Dim NAK() As Byte
        Dim EOT() As Byte
        Dim ENQ() As Byte

        ' ********+ INIZIALIZZAZIONE *****
        lSecondoGiro = False
        lTImeOut = False
        conta_nak = 0
        conta_errata = 0
        numsec = 0

        NAK = New Byte(0) {}
        EOT = New Byte(0) {}
        num_tentativi_nak = 0
        ENQ = New Byte(0) {}

        nConta = 0
        nMaxTentativiCMD = 0
        ComandoRipetuto = cComando

        ' One-byte buffers: ENQ is written three times and NAK once before the frame, and EOT once
        ' after the reply.
        NAK(0) = 5
        EOT(0) = 6
        ENQ(0) = 24

        ' Timeout in milliseconds for both the handshake wait (endTimeOut) and the reply wait
        ' (startTimeOut); a value of 0 would skip the elapsed check and wait until the handler
        ' clears the flags.
        TimeOutAck = 45000
        startTimeOut = TimeOutAck
        endTimeOut = TimeOutAck

        ' Retry budgets. numsec counts command NAK/ERR retries together with every 1A, cPaperEnd,
        ' cSpoOpen and cDispNok retry, and conta_nak counts handshake retries. Neither is reset
        ' between passes, so one call allows the first try plus 10 retries of each kind in total.
        nMaxTentativiCMD = 10
        num_tentativi_nak = 10
        numsec = 0
        conta_nak = 0
        InviaSingleRS232 = False

        ' Each pass sends one frame. COMPONI, at the end of the loop, is the jump target for
        ' passes that send a status query or resend the original command.
        While (True)
            If Not lRipeti Then
                lSecondoGiro = False
            Else
                ' After cPaperEnd, cSpoOpen or cDispNok, this pass sends the query "?/" instead of
                ' the original; a "00" answer to it then triggers a resend of the original.
                lRipeti = False
                lSecondoGiro = True
                cComando = "?/"
            End If
            ' ********************************************************
            WaitRispostaRS232 = False
            WaitRispostaComandoRS232 = False
            ' Adds the trailing "/" if absent and then PrimoCarattere, so both are covered by the
            ' checksum computed next.
            If cComando.Length > 0 Then
                If Not (cComando.Substring(cComando.Length - 1, 1) = "/") Then
                    cComando += "/"
                End If
                cComando = PrimoCarattere & cComando
            Else
                Exit While
            End If
            ' ********************************************************
            ' Invio (CON STX...CRC...ETX)
            CompletaSF20(cComando)
            cComando = ComandoSF20
            ' ********************************************************
            Dim cbuffer() As Byte = System.Text.Encoding.Default.GetBytes(cComando)
            Try
                If SerialPort1.IsOpen = False Then SerialPort1.Open()
                ' Handshake: after the ENQ and NAK bytes, the handler in ACK/NAK mode sets
                ' RispostaRS232. NAK or ERR repeats the handshake after 50 ms; anything else,
                ' including the empty value left by a timeout, moves on.
                While (True)
                    nConta = 0
                    lTImeOut = False
                    SerialPort1.Write(ENQ, 0, 1)
                    SerialPort1.Write(ENQ, 0, 1)
                    SerialPort1.Write(ENQ, 0, 1)
                    'A seconda del comando
                    WaitRispostaRS232 = True
                    AspettoACKNAK = True
                    startTime = System.DateTime.Now
                    SerialPort1.Write(NAK, 0, 1)
                    While (WaitRispostaRS232)
                        Application.DoEvents()
                        If endTimeOut > 0 Then
                            endTime = System.DateTime.Now
                            elapsedTime = endTime.Subtract(startTime)
                            ' Elapsed milliseconds are built from the minute, second and
                            ' millisecond parts only, which is enough against a 45000 ms limit:
                            ' 0:00:44.900 gives 44900, still below it.
                            nConta = elapsedTime.Minutes * 60 * 1000 + elapsedTime.Seconds * 1000 + elapsedTime.Milliseconds
                            If nConta >= endTimeOut Then
                                WaitRispostaRS232 = False
                                WaitRispostaComandoRS232 = False
                                RispostaRS232 = ""
                                lTImeOut = True
                            End If
                        End If
                    End While
                    If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                        If num_tentativi_nak > 0 Then
                            ' conta_nak starts at 0, so the 11th NAK or ERR handshake answer
                            ' within this call gives up.
                            If conta_nak = num_tentativi_nak Then
                                InviaSingleRS232 = False
                                RispostaSingleCMD = ""
                                Exit Function
                            Else
                                conta_nak += 1
                            End If
                        End If
                        Thread.Sleep(50)
                    Else
                        Exit While
                    End If
                End While

                If lTImeOut Then
                    lTImeOut = False
                    InviaSingleRS232 = False
                    RispostaSingleCMD = ""
                    Exit Function
                End If

                ' Command phase: the handler now waits for a framed reply, so both flags must
                ' clear. A NAK or ERR resends the same frame after 50 ms and is counted in numsec.
                While (True)
                    AspettoACKNAK = False
                    WaitRispostaRS232 = True
                    WaitRispostaComandoRS232 = True
                    startTime = System.DateTime.Now
                    SerialPort1.Write(cbuffer, 0, cbuffer.Length)
                    nConta = 0
                    lTImeOut = False
                    ' The handler clears WaitRispostaRS232 on a leading ACK but clears
                    ' WaitRispostaComandoRS232 only on a NAK or a complete frame, so the loop
                    ' waits for the frame itself.
                    While (WaitRispostaRS232 Or WaitRispostaComandoRS232)
                        Application.DoEvents()
                        If startTimeOut > 0 Then
                            endTime = System.DateTime.Now
                            elapsedTime = endTime.Subtract(startTime)
                            nConta = elapsedTime.Minutes * 60 * 1000 + elapsedTime.Seconds * 1000 + elapsedTime.Milliseconds
                            If nConta >= startTimeOut Then
                                WaitRispostaRS232 = False
                                WaitRispostaComandoRS232 = False
                                lTImeOut = True
                            End If
                        End If
                    End While
                    If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                        RispostaRS232 = ""
                        If nMaxTentativiCMD > 0 Then
                            If numsec = nMaxTentativiCMD Then
                                InviaSingleRS232 = False
                                RispostaSingleCMD = ""
                                Exit Function
                            Else
                                numsec += 1
                            End If
                        End If
                        Thread.Sleep(50)
                    Else
                        Exit While
                    End If
                End While

                If lTImeOut Then
                    lTImeOut = False
                    RispostaRS232 = ""
                    InviaSingleRS232 = False
                    RispostaSingleCMD = ""
                    Exit Function
                End If

                ' Written once the reply is complete; the return code is then read from the
                ' payload.
                SerialPort1.Write(EOT, 0, 1)

                '********** PORTA IN ATTESA DATI DI RITORNO

                ' ********* CONTROLLI SULLA RISPOSTA... ********* '

                Dim CC As String = RispostaComandoRS232
                ' A payload shorter than two characters throws here, and the Catch returns False
                ' with an empty RispostaSingleCMD.
                Dim CodiceRitorno As String = CC.Substring(0, 2)
                Dim rc1 As String = ""
                Dim nChiusura As String = ""

                ' "00" to the original command is success. "00" to the status query means the
                ' condition has cleared, so the original is restored and resent.
                If CodiceRitorno = "00" Then
                    If lSecondoGiro = False Then
                        RispostaSingleCMD = CC
                        InviaSingleRS232 = True
                    Else
                        lRipeti = False
                        lSecondoGiro = False
                        cComando = ComandoRipetuto
                        GoTo COMPONI
                    End If
                    Exit Function

                ElseIf CodiceRitorno = "1A" Then
                    ' 1A resends the original command directly, without a status query.
                    If nMaxTentativiCMD > 0 Then
                        If numsec = nMaxTentativiCMD Then
                            InviaSingleRS232 = False
                            RispostaSingleCMD = "1A"
                            Exit Function
                        Else
                            numsec += 1
                        End If
                    End If
                    System.Threading.Thread.Sleep(50)
                    lRipeti = False
                    lSecondoGiro = False
                    cComando = ComandoRipetuto
                    GoTo COMPONI

                ElseIf CodiceRitorno = cPaperEnd Then
                    If nMaxTentativiCMD > 0 Then
                        If numsec = nMaxTentativiCMD Then
                            InviaSingleRS232 = False
                            RispostaSingleCMD = cPaperEnd
                            Exit Function
                        Else
                            numsec += 1
                        End If
                    End If
                    Thread.Sleep(50)
                    lRipeti = True
                    lSecondoGiro = False
                    GoTo COMPONI

                ElseIf CodiceRitorno = cSpoOpen Then
                    If nMaxTentativiCMD > 0 Then
                        If numsec = nMaxTentativiCMD Then
                            InviaSingleRS232 = False
                            RispostaSingleCMD = cSpoOpen
                            Exit Function
                        Else
                            numsec += 1
                        End If
                    End If
                    Thread.Sleep(50)
                    lRipeti = True
                    lSecondoGiro = False
                    GoTo COMPONI

                ElseIf CodiceRitorno = cDispNok Then
                    '06/11/2018
                    If nMaxTentativiCMD > 0 Then
                        If numsec = nMaxTentativiCMD Then
                            InviaSingleRS232 = False
                            RispostaSingleCMD = cDispNok
                            Exit Function
                        Else
                            numsec += 1
                        End If
                    End If
                    System.Threading.Thread.Sleep(50)
                    lRipeti = True
                    lSecondoGiro = False
                    GoTo COMPONI

                ElseIf CodiceRitorno = "52" Then
                    ' 52 fails immediately, without any retry.
                    InviaSingleRS232 = False
                    RispostaSingleCMD = "52"
                    Exit Function

                Else
                    ' Any other code fails immediately and is returned as the response.
                    InviaSingleRS232 = False
                    RispostaSingleCMD = CodiceRitorno
                End If
            Catch ex As Exception
                ' An exception from opening or writing the port, or from parsing the reply, ends
                ' the call with False and an empty response.
                InviaSingleRS232 = False
                RispostaSingleCMD = ""
            End Try
Exit_Function:
            Exit Function

' Falls through to End While, so the next pass starts with cComando and lRipeti already set for
' it.
COMPONI:
            '*********************************************************************
        End While

    End Function

    ''' <summary>
    ''' Runs on the serial port's event thread. Data accumulates in RXbufferRS232, and the flags are
    ''' cleared only once a result is decided, so a partial frame leaves the sender waiting for the
    ''' next event.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        '22/02/2011
        Dim Appoggio As String
        Try
            While (True)
                RXbufferRS232 = RXbufferRS232 & SerialPort1.ReadExisting()
                Appoggio = RXbufferRS232

                ' Handshake mode: the whole buffer must equal cNAK or cACK at this event; anything
                ' else, including a partial or longer read, is reported as ERR.
                If AspettoACKNAK Then
                    If Appoggio = cNAK Then
                        RispostaRS232 = "NAK"
                        WaitRispostaRS232 = False
                        RXbufferRS232 = ""
                        Exit Sub
                    ElseIf Appoggio = cACK Then
                        RispostaRS232 = "ACK"
                        WaitRispostaRS232 = False
                        RXbufferRS232 = ""
                        Exit Sub
                    End If
                    RispostaRS232 = "ERR"
                    WaitRispostaRS232 = False
                    RXbufferRS232 = ""
                    Exit Sub
                End If
                ' Command mode: each leading cACK is consumed and reported by clearing
                ' WaitRispostaRS232, then the port is read again. If the ACK was all that arrived,
                ' the buffer becomes empty, the next Substring throws, and the empty Catch ends
                ' the event with WaitRispostaComandoRS232 still set.
                If Appoggio.Substring(0, 1) = cACK Then
                    RispostaRS232 = "ACK"
                    WaitRispostaRS232 = False
                    If Appoggio.Length = 1 Then
                        RXbufferRS232 = ""
                    Else
                        RXbufferRS232 = RXbufferRS232.Substring(1)
                    End If
                Else
                    Exit While
                End If
                '************************************+

            End While

            ' A leading NAK releases both waits in InviaSingleRS232, which then resends the frame.
            If Appoggio.Substring(0, 1) = cNAK Then
                RispostaRS232 = "NAK"
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
                RXbufferRS232 = ""

            End If

            'ricevuto fine messaggio

            If Appoggio.Substring(Appoggio.Length - 1, 1) = ChrW(3) Then
                If Appoggio.Substring(0, 1) = cACK Then
                    RispostaRS232 = "ACK"
                    Appoggio = Appoggio.Substring(1)
                End If
                '19/02/2011
                RispostaComandoRS232 = Appoggio
                ' The frame ends with character 3: the first character and the last three (two
                ' checksum characters and the terminator) are stripped, matching the layout
                ' CompletaSF20 builds. Character 2, "00OK", "57", character 3 gives "00OK".
                ' Without the terminator the buffer is kept for the next event.
                RispostaComandoRS232 = RispostaComandoRS232.Substring(1)
                RispostaComandoRS232 = RispostaComandoRS232.Substring(0, RispostaComandoRS232.Length - 3)
                '*********************+
                RXbufferRS232 = ""
                ' Clearing both flags releases the command-phase wait in InviaSingleRS232.
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False

            Else

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Frames cCom as character 2, cCom, a two-digit checksum and character 3, in ComandoSF20. The
    ''' checksum sums character codes modulo 256 and then takes modulo 100: for "AB/" the sum is
    ''' 65+66+47=178, and 178 mod 100 = 78 gives "78"; a result of 5 pads to "05".
    ''' </summary>
    Private Sub CompletaSF20(ByVal cCom As String)

        Dim k As Integer
        Dim ndx As Integer
        ComandoSF20 = ChrW(2) & cCom

        ndx = 0
        k = 0
        For k = 0 To cCom.Length - 1

            ndx = ndx + Asc(cCom.Substring(k, 1))
            ndx = ndx Mod 256

        Next
        ndx = ndx Mod 100
        CKbyte = ndx.ToString.Trim.PadLeft(2, "0")
        ComandoSF20 = ComandoSF20 & CKbyte & ChrW(3)

    End Sub

    ''' <summary>
    ''' Closure-number mode: enables NumericUpDown4, disables the date pickers and clears TextBox2
    ''' for input.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If linit Then Return
        linit = True

        If RadioButton1.Checked = True Then
            DateTimePicker1.Enabled = False
            DateTimePicker2.Enabled = False
            Label5.Enabled = False
            NumericUpDown4.Enabled = True
            TextBox2.Text = ""
            TextBox2.ReadOnly = False
            TextBox2.BackColor = Color.White
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' Date-range mode: enables both date pickers and Label5 and disables NumericUpDown4.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If linit Then Exit Sub
        linit = True

        If RadioButton2.Checked = True Then
            DateTimePicker1.Enabled = True
            DateTimePicker2.Enabled = True
            Label5.Enabled = True
            NumericUpDown4.Enabled = False
            TextBox2.Text = ""
            TextBox2.ReadOnly = False
            TextBox2.BackColor = Color.White
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' Daily mode: disables the other inputs and shows the fixed read-only text "DAY OPEN" on
    ''' yellow.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If linit Then Exit Sub
        linit = True

        If RadioButton3.Checked = True Then
            DateTimePicker1.Enabled = False
            DateTimePicker2.Enabled = False
            Label5.Enabled = False
            NumericUpDown4.Enabled = False
            TextBox2.Text = "DAY OPEN"
            TextBox2.ReadOnly = True
            TextBox2.BackColor = Color.Yellow
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' Validates the chosen search and runs the routine for the selected mode and firmware, with
    ''' ModelloNewFW choosing the New variant. It then displays the results unless lErrore is set.
    ''' </summary>
    Private Sub Button77_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button77.Click

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ' linit is held while the controls are cleared, so the handlers that test it do nothing
        ' during the reset.
        linit = True
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ListBox3.Items.Clear()
        ListBox4.Items.Clear()
        ListBox5.Items.Clear()
        ComboBox1.SelectedIndex = -1
        TextBox1.Text = ""
        TextBox2.Text = ""
        linit = False

        Dim AppoggioLINE As String = ""
        Dim CicloOK As Boolean = True
        Dim nPuntoDiVerifica As Integer = 0
        Dim DatiIN As String = ""
        If RadioButton1.Checked = True Then

            ' A closure number of 0 is rejected, and so is one above ChiusuraMax.
            If NumericUpDown4.Value = 0 Then
                'ATTENZIONE!! Specificare un numero di Chiusura Fiscale valido!
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Indicare un Numero di Chiusura Fiscale valido!", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                NumericUpDown4.Focus()
                Exit Sub
            End If

            If NumericUpDown4.Value > ChiusuraMax Then
                'ATTENZIONE!! Specificare un numero di Chiusura Fiscale valido!
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Il numero di Chiusura Fiscale non può essere superiore a " & ChiusuraMax.ToString.Trim & " che è l'ultima chiusura della stampante!", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                NumericUpDown4.Focus()
                Exit Sub
            End If


            ' Button1 and Button2 stay disabled while the search runs and are re-enabled after it
            ' in every mode.
            Button1.Enabled = False
            Button2.Enabled = False
            If Not ModelloNewFW Then
                RicercaPerChiusura()
            Else
                RicercaPerChiusuraNew()
            End If

        ElseIf RadioButton2.Checked = True Then

            Dim DataDaString As String

            Dim DataA As Date = DateTimePicker2.Value
            Dim DataDa As Date = DateTimePicker1.Value
            Dim DataATring As String

            ' Dates become yyMMdd numbers so they compare numerically: the year 2023 contributes
            ' "23", and month 5 contributes "05".
            DataDaString = DateTimePicker1.Value.Year.ToString.Trim.Substring(2, 2) & DateTimePicker1.Value.Month.ToString.Trim.PadLeft(2, "0") & DateTimePicker1.Value.Day.ToString.Trim.PadLeft(2, "0")
            DataATring = DateTimePicker2.Value.Year.ToString.Trim.Substring(2, 2) & DateTimePicker2.Value.Month.ToString.Trim.PadLeft(2, "0") & DateTimePicker2.Value.Day.ToString.Trim.PadLeft(2, "0")

            Dim wData1 As Long = Convert.ToInt64(DataDaString)
            Dim wData2 As Long = Convert.ToInt64(DataATring)

            If wData2 < wData1 Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! La Data di fine ricerca non può essere minore della Data di inizio ricerca!", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                DateTimePicker2.Focus()
                Exit Sub
            End If
            ' DateDiff counts day boundaries, so the limit of 4 allows an inclusive span of up to
            ' 5 calendar days: start day 1 with end day 5 passes, and end day 6 is rejected.
            Dim piDay As Integer = DateDiff(DateInterval.Day, DataDa, DataA)
            If piDay > 4 Then
                'ATTENZIONE!! Il periodo di ricerca può essere massimo di 4 giorni!
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Il periodo di ricerca può essere massimo di 4 giorni!", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                DateTimePicker2.Focus()
                Exit Sub
            End If
            Button1.Enabled = False
            Button2.Enabled = False
            If Not ModelloNewFW Then
                RicercaPerData()
            Else
                RicercaPerDataNew()
            End If

        ElseIf RadioButton3.Checked = True Then
            Button1.Enabled = False
            Button2.Enabled = False
            If Not ModelloNewFW Then
                RicercaDaily()
            Else
                RicercaDailyNew()
            End If
        End If
        Button1.Enabled = True
        Button2.Enabled = True

        If Not lErrore Then  'false se non ci sono errori

            If TipoDFGE = TipoPrnDFGE.PrinterLISTA Then

                ListBox1.Items.Clear()
                'Visualizza documenti
                If Bufferdati.Length > 0 Then
                    Me.Cursor = Cursors.WaitCursor
                    Label222.Text = "Visualizzazione dati ricevuti da DFGE in corso..."
                    Panel23.Visible = True
                    ' DoEvents lets the wait panel paint before the parsing loop.
                    My.Application.DoEvents()
                    DatiIN = Bufferdati
                    While (CicloOK)
                        If DatiIN.Length = 0 Then
                            CicloOK = False
                        Else
                            ' InStr is 1-based and returns the position of the CR; the line is
                            ' everything before it, and DatiIN resumes after the LF. For "AB/x" CR
                            ' LF "CD" it returns 5, giving the line "AB/x" and the rest "CD". Text
                            ' after the last CRLF is dropped.
                            nPuntoDiVerifica = InStr(1, DatiIN, ChrW(13) & ChrW(10))
                            If nPuntoDiVerifica = 0 Then
                                DatiIN = ""
                            Else
                                AppoggioLINE = DatiIN.Substring(0, nPuntoDiVerifica - 1)
                                DatiIN = DatiIN.Substring(nPuntoDiVerifica + 1)
                                ' Only the part before the first "/" is shown, indented by nine
                                ' spaces, so "AB/x" becomes "AB".
                                nPuntoDiVerifica = AppoggioLINE.IndexOf("/")
                                If nPuntoDiVerifica > -1 Then
                                    AppoggioLINE = AppoggioLINE.Substring(0, nPuntoDiVerifica)
                                End If
                                ListBox1.Items.Add(Space(9) & AppoggioLINE)
                            End If
                        End If
                    End While
                    Label222.Text = ""
                    Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                End If

            Else
                'Visualizza documenti
                If Not ModelloNewFW Then
                    ' With the old firmware, TipoDFGE is switched to PrinterLISTARICEVUTA after
                    ' the documents are shown; the new-firmware path leaves it unchanged.
                    VediDocumenti()
                    TipoDFGE = TipoPrnDFGE.PrinterLISTARICEVUTA
                Else
                    VediDocumentiNew()
                End If
            End If
        End If
    End Sub


End Class
