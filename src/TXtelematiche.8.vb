Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Re-entrancy guard: True while Load sets controls and while a radio handler runs, so
    ''' CheckedChanged events raised by those changes return at once.
    ''' </summary>
    Dim linit As Boolean
    ''' <summary>
    ''' Number of the last fiscal closure, read from the printer by the first timer tick; it stays 0
    ''' if that query fails.
    ''' </summary>
    Dim ChiusuraMax As Integer

    ''' <summary>
    ''' Releases the printer link of the active transport before handing control back: CommType 2
    ''' closes the UDP socket, and any other value closes the TCP stream and client. Errors from a
    ''' link that was never opened are ignored. RestartComunicazione is then set True and the main
    ''' form is shown again.
    ''' </summary>
    Private Sub TXtelematiche_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If CommType = 2 Then
                RXUdpClient.Close()
            Else
                netstream.Close()
                client1.Close()
            End If
        Catch ex As Exception
        End Try
        RestartComunicazione = True
        Main.Show()

    End Sub

    ''' <summary>
    ''' Resets the form to its initial state with linit set, so the control changes made here do not
    ''' run the radio handlers' logic. Timer1 is armed only at the end, with a 300 ms interval,
    ''' which defers the closure query until loading has finished and cPaperEnd, cSpoOpen and
    ''' cDispNok have been assigned.
    ''' </summary>
    Private Sub TXtelematiche_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Init Form delle Trasmissioni Corrispettivi
        linit = True
        Panel23.Visible = False

        Timer1.Enabled = False
        Timer1.Interval = 300

        Label4.Text = ""

        Me.Text = "telreRio versione " + AppVersion + " - Trasmissioni Corrispettivi"

        SetPanel1()

        TastoSeloTX = 0
        SettaColoreTastiTX()

        NumericUpDown1.Value = 0
        NumericUpDown4.Value = 0
        DateTimePicker1.Value = Date.Now
        DateTimePicker2.Value = Date.Now
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        ' Because linit is True, these assignments do not run the RadioButton1 and RadioButton2
        ' handlers, so the enabled state of the pickers and number fields is not changed here.
        RadioButton3.Checked = True
        RadioButton4.Checked = False
        RadioButton5.Checked = False
        RadioButton6.Checked = False

        DataGridView1.Rows.Clear()

        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ListBox3.Items.Clear()
        ListBox4.Items.Clear()
        ListBox5.Items.Clear()
        ListBox6.Items.Clear()

        ' Status codes for paper end, cover open and display not connected, which the send
        ' routines treat as recoverable by polling with ?/; they must be set before any send, and
        ' Timer1 is enabled only after this point.
        cPaperEnd = "2C"
        cSpoOpen = "33"
        cDispNok = "61"

        ChiusuraMax = 0
        ' No TCP link counts as open until ApriTCPIP succeeds.
        TCPIPattivo = False

        ' Tab order: Button3 first, then RadioButton1 with its two number fields, RadioButton2
        ' with its two date pickers, then the remaining options and the grid.
        Button3.TabIndex = 0
        RadioButton1.TabIndex = 1
        NumericUpDown4.TabIndex = 2
        NumericUpDown1.TabIndex = 3
        RadioButton2.TabIndex = 4
        DateTimePicker1.TabIndex = 5
        DateTimePicker2.TabIndex = 6
        RadioButton3.TabIndex = 7
        RadioButton4.TabIndex = 8
        RadioButton5.TabIndex = 9
        RadioButton6.TabIndex = 10
        DataGridView1.TabIndex = 11

        Timer1.Enabled = True
        linit = False
    End Sub

    ''' <summary>
    ''' The header labels mirror the values saved in Module1; the firmware line stays blank unless
    ''' VersioneFW has text.
    ''' </summary>
    Private Sub SetPanel1()
        Label1.Text = SalvaLabel1
        Label2.Text = SalvaLabel2
        Label327.Text = SalvaLabel327
        Label223.Text = ""
        If VersioneFW.Length > 0 Then
            Label223.Text = "Versione FW: " & VersioneFW
        End If

    End Sub

    ''' <summary>
    ''' Paints all four transmission buttons in the dark unselected scheme, then highlights the one
    ''' matching TastoSeloTX: 1 is Button1, 3 is Button7, 4 is Button5 and 6 is Button4. Any other
    ''' value, such as the 0 set at load, leaves none highlighted.
    ''' </summary>
    Private Sub SettaColoreTastiTX()
        Button1.BackColor = Color.FromArgb(60, 60, 59)
        Button1.ForeColor = Color.FromArgb(54, 169, 225)
        Button7.BackColor = Color.FromArgb(60, 60, 59)
        Button7.ForeColor = Color.FromArgb(54, 169, 225)
        Button5.BackColor = Color.FromArgb(60, 60, 59)
        Button5.ForeColor = Color.FromArgb(54, 169, 225)
        Button4.BackColor = Color.FromArgb(60, 60, 59)
        Button4.ForeColor = Color.FromArgb(54, 169, 225)

        If TastoSeloTX = 1 Then
            Button1.BackColor = Color.LightGray
            Button1.ForeColor = Color.Black
        ElseIf TastoSeloTX = 3 Then
            Button7.BackColor = Color.LightGray
            Button7.ForeColor = Color.Black
        ElseIf TastoSeloTX = 4 Then
            Button5.BackColor = Color.LightGray
            Button5.ForeColor = Color.Black
        ElseIf TastoSeloTX = 6 Then
            Button4.BackColor = Color.LightGray
            Button4.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' One-shot: the timer disables itself first, so the query runs once. It asks the printer over
    ''' the configured transport with i/ and reads the last closure number from the reply into both
    ''' number fields. With CommType 1 no branch runs and ret stays False, so the fields keep 0.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Dim ret As Boolean = False
        Dim RispSingleCMD As String = ""
        Dim ind As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        Label222.Text = "Avvio richiesta Ultima Chiusura Fiscale..."
        ' DoEvents lets the status label repaint before the blocking send.
        My.Application.DoEvents()
        Panel23.Visible = True

        If CommType = 2 Then
            ' The socket is created just before sending; the send routines use the shared
            ' RXUdpClient or netstream that these calls set.
            ApriUDP()
            ret = InviaSingleUDP("i/")
        ElseIf CommType = 3 Then
            ApriTCPIP()
            ret = InviaSingleTCP("i/")
        ElseIf CommType = 4 Then
            ApriTCPIP()
            ret = InviaSingleTCP_DCR("i/")
        End If
        If ret = True Then
            RispSingleCMD = RispostaSingleCMD
            ' The reply must have at least 10 characters; the first 9 are skipped, and the closure
            ' number is the third slash-terminated field. For example, if the text after the 9th
            ' character is 'A/B/ 123/...', InStr returns positions 2, 2 and 5. The cuts leave 'B/
            ' 123/...' and then ' 123/...', and the third pass takes Substring(0, 4).Trim(), which
            ' gives '123'.
            If RispSingleCMD.Length >= 10 Then
                RispSingleCMD = RispSingleCMD.Substring(9)
                Dim ChisuraLetta As String = ""
                For a = 0 To 2
                    ind = InStr(1, RispSingleCMD, "/", CompareMethod.Text)
                    If ind > 0 Then
                        If a = 2 Then
                            ChisuraLetta = RispSingleCMD.Substring(0, ind - 1).Trim()
                        End If
                        ' Because ind is 1-based, Substring(ind) starts just after the slash.
                        RispSingleCMD = RispSingleCMD.Substring(ind)
                    End If
                Next
                ' Both number fields start at the latest closure number.
                ChiusuraMax = Convert.ToInt32(ChisuraLetta)
                NumericUpDown4.Value = ChiusuraMax
                NumericUpDown1.Value = ChiusuraMax
            End If
        End If

        Label222.Text = ""
        Panel23.Visible = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Selecting this option enables the two number fields and disables the date pickers;
    ''' unchecking it changes nothing. linit blocks nested calls while the controls change.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If linit Then Return
        linit = True

        If RadioButton1.Checked = True Then
            DateTimePicker1.Enabled = False
            DateTimePicker2.Enabled = False
            NumericUpDown4.Enabled = True
            NumericUpDown1.Enabled = True
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' Mirror of the RadioButton1 handler: selecting it enables the date pickers and disables the
    ''' number fields.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If linit Then Exit Sub
        linit = True

        If RadioButton2.Checked = True Then
            DateTimePicker1.Enabled = True
            DateTimePicker2.Enabled = True
            NumericUpDown4.Enabled = False
            NumericUpDown1.Enabled = False
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' Opens the socket used before the i/ query: it binds the local port PortaUDP, and if that
    ''' throws, the exception is dropped and RXUdpClient keeps its earlier value.
    ''' </summary>
    Private Sub ApriUDP()
        Try
            RXUdpClient = New System.Net.Sockets.UdpClient(PortaUDP)
            RXbufferUDP = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Connects synchronously to IPprint on PortaUDP, waits 300 ms, and takes the stream only if
    ''' the client reports Connected. TCPIPattivo ends True only on that path, so a failed attempt
    ''' leaves it False and netstream holding whatever it held before.
    ''' </summary>
    Private Sub ApriTCPIP()
        'Inizializzo connessione TCP-IP
        Dim eTCP As Boolean = False
        Try
            client1 = New TcpClient(IPprint, PortaUDP)
            Thread.Sleep(300)
            If client1.Connected = False Then
                eTCP = True
            Else
                netstream = client1.GetStream
            End If
        Catch ex As Exception
            eTCP = True
        End Try
        TCPIPattivo = False
        If eTCP = False Then
            TCPIPattivo = True
        End If
    End Sub

    ''' <summary>
    ''' Sends one command over the TCP stream and waits for a reply, with the same status handling
    ''' as the UDP routine: True on 00 (or on 52 while ModelloNewFW is False), retries on busy, ?/
    ''' polling on paper, cover or display codes, and the code itself in RispostaSingleCMD on
    ''' failure. The command goes out with only a trailing slash added, without PrimoCarattere or
    ''' CompletaSF20 framing, and no ACK bytes are exchanged. Timeouts, closed connections and
    ''' exceptions tear the link down and return False with an empty reply.
    ''' </summary>
    Private Function InviaSingleTCP(ByVal cComando As String) As Boolean
        'Invia singolo comando al RT e aspetta la risposta
        '===========================================================================================================
        Dim writer As BinaryWriter = Nothing
        Dim reader As BinaryReader = Nothing
        Dim dataRX As Byte() = New Byte(1024) {}
        Dim BytesRead As Long = 0
        Dim BufferRX As String = ""
        Dim buffer As String = ""
        Dim comandoTCP As String = ""
        Dim espl As String = ""
        Dim err As Boolean = False
        Dim timeout As Boolean = False
        Dim Espera As Long = 0
        Dim Ricevuto As Boolean = False
        Dim timeoutNum As Long = 0
        Dim RispSingleCMD As String = ""
        Dim ArchiveFull As Boolean = False
        Dim NumeroMaxRipetizioni As Integer = 10
        Dim ncount As Integer = 0
        Dim ComandoSaveOriginale As String
        ComandoSaveOriginale = cComando
        ' A closed link is reopened once; if that fails, the jump to Fine returns False with an
        ' empty reply without touching the socket.
        If TCPIPattivo = False Then
            ApriTCPIP()
        End If
        If TCPIPattivo = False Then
            GoTo Fine
        End If
        err = False
        Try
            ' Reader and writer are local wrappers around the shared netstream.
            writer = New BinaryWriter(netstream)
            reader = New BinaryReader(netstream)
        Catch ex As Exception
            err = True
        End Try
        If err = True Then
            GoTo ChiudiTCP
        End If
        Dim esciOk As Boolean
        ncount = 0
        Do
            ' ArchiveFull marks a pending poll: when it is set, this pass sends ?/, and esciOk
            ' records that a 00 reply means resend the saved command instead of returning.
            If ArchiveFull = False Then
                esciOk = False
            Else
                ArchiveFull = False
                esciOk = True
                cComando = "?/"
            End If
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando = cComando & "/"
            End If
            ' Wait limit of 30000 ms, counted in 10 ms sleep steps, so time spent reading is not
            ' included.
            timeoutNum = 30000
            timeout = False
            Espera = 0
            Ricevuto = False
            buffer = ""
            BufferRX = ""
            Try
                If netstream.CanWrite Then
                    Dim sendBytes As [Byte]() = Encoding.Default.GetBytes(cComando)
                    writer.Write(sendBytes, 0, sendBytes.Length)
                Else
                    err = True
                End If
                If err = False Then
                    If netstream.CanRead Then
                        ' Polls DataAvailable without blocking; as soon as 8 or more characters
                        ' have accumulated, the buffer is treated as the complete reply.
                        Do While Not timeout And Not Ricevuto
                            If netstream.DataAvailable = True Then
                                BytesRead = reader.Read(dataRX, 0, dataRX.Length)
                                ' A read of 0 bytes means the peer closed the connection, so the
                                ' link is torn down.
                                If BytesRead = 0 Then
                                    GoTo ChiudiTCP
                                Else
                                    BufferRX += Encoding.Default.GetString(dataRX, 0, BytesRead)
                                    buffer = BufferRX
                                    Dim nc = buffer.Length
                                    If nc >= 8 Then
                                        Ricevuto = True
                                    End If
                                End If
                            End If
                            Thread.Sleep(10)
                            Espera += 10
                            If Espera >= timeoutNum Then
                                timeout = True
                            End If
                        Loop
                        If timeout = True Then
                            timeout = False
                            GoTo ChiudiTCP
                        End If
                        ' The first two characters are the status code, as in the UDP routine.
                        espl = buffer.Substring(0, 2)
                        If espl = "00" Then
                            If esciOk = False Then
                                RispostaSingleCMD = buffer
                                InviaSingleTCP = True
                                Exit Do
                            Else
                                ArchiveFull = False
                                esciOk = False
                                cComando = ComandoSaveOriginale
                                Continue Do
                            End If
                        ElseIf espl = "52" Then
                            If ModelloNewFW = False Then
                                RispostaSingleCMD = buffer
                                InviaSingleTCP = True
                                AltreChiusureInData = True
                                Exit Do
                            Else
                                InviaSingleTCP = False
                                RispostaSingleCMD = "52"
                                Exit Do
                            End If
                        ElseIf espl = "1A" Then
                            'Stampante Busy - Ripete il comando
                            If NumeroMaxRipetizioni > 0 Then
                                ' ncount is shared by the busy branch and the paper, cover and
                                ' display branches; with a limit of 10, the 11th such reply ends
                                ' the call.
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = "1A"
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = False
                            esciOk = False
                            cComando = ComandoSaveOriginale
                            Continue Do
                        ElseIf espl = cPaperEnd Then
                            'Carta finita - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = cPaperEnd
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ' ArchiveFull makes the next pass send ?/ rather than the original
                            ' command.
                            ArchiveFull = True
                            esciOk = False
                            Continue Do
                        ElseIf espl = cSpoOpen Then
                            'Sportello rotolo carta aperto - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = cSpoOpen
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do
                        ElseIf espl = cDispNok Then
                            'Display disconnesso - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = cDispNok
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do
                        ElseIf espl = "53" Then
                            ' 53, 51, 59 and any other code end with False and that code in
                            ' RispostaSingleCMD, and the connection is left open.
                            InviaSingleTCP = False
                            RispostaSingleCMD = "53"
                            Exit Do
                        ElseIf espl = "51" Then
                            InviaSingleTCP = False
                            RispostaSingleCMD = "51"
                            Exit Do
                        ElseIf espl = "59" Then
                            InviaSingleTCP = False
                            RispostaSingleCMD = "59"
                            Exit Do
                        Else
                            InviaSingleTCP = False
                            RispostaSingleCMD = espl
                            Exit Do
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception during the write or read sets err, which after the loop routes to
                ' ChiudiTCP.
                err = True
            End Try
            ' Reached when the stream cannot be written or read, or after an exception; the
            ' branches above leave by Exit Do or Continue Do.
            Exit Do
        Loop
        If err = True Then
            GoTo ChiudiTCP
        End If
        ' A normal exit keeps TCPIPattivo True and the stream open, so the next command reuses the
        ' connection.
        Exit Function
' Error path: marks the link inactive and closes the stream and client, ignoring close errors,
' then falls through to Fine.
ChiudiTCP:
        TCPIPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try
' Both jump targets end with False and an empty reply.
Fine:
        InviaSingleTCP = False
        RispostaSingleCMD = ""
    End Function

    ''' <summary>
    ''' UDP counterpart of InviaSingleTCP, used when CommType is 2. It probes with byte 5 until ACK,
    ''' sends the prefixed command framed by CompletaSF20, collects the reply until Chr(3),
    ''' acknowledges it with byte 6, then acts on the two-character status code. Results come back
    ''' the same way, through the return value and RispostaSingleCMD.
    ''' </summary>
    Private Function InviaSingleUDP(ByVal cComando As String) As Boolean
        Dim blnNUM As Integer = 0
        Dim blnIN As Boolean = False
        Dim blnGiaD As Boolean = False
        Dim blnOUT As Boolean = False
        Dim intCTR As Integer = 0
        Dim intRICH As Integer = 0
        Dim intCTR2 As Integer = 0
        Dim byMessage() As Byte
        Dim byAccetto() As Byte
        Dim cCMDORG As String
        Dim dtI As DateTime
        Dim dtF As DateTime
        Dim tSpan As TimeSpan
        Dim lngDBLEN As Long
        Dim lngTimeOutTotal As Long
        Dim lngTimeOutSeq As Long
        Dim lngTimeOutTX As Long
        Dim intMAXTX As Integer
        Dim intMAXRX As Integer
        'Verifico host
        'lo stato effettivo lo desumo o dalla risposta
        'oppure dalla presenza di segnali raster
        Dim dataACKTX(0 To 0) As Byte
        Dim dataACKRX(0 To 0) As Byte
        intMAXTX = 0
        lngDBLEN = 0
        intMAXRX = 0
        cCMDORG = cComando
        dataACKTX(0) = 5
        dataACKRX(0) = 6
        ' Both waits give up after 45000 ms; the retry limits are 10 for the probe (intCTR2) and
        ' 10 for the command and status retries together (intCTR).
        lngTimeOutTotal = 45000
        lngTimeOutSeq = lngTimeOutTotal
        lngTimeOutTX = lngTimeOutTotal
        'SBLOCCO COMANDO SUCCESSIVO X AVERE UN TIMEOUT NON BLOCCANTE
        intMAXRX = 10
        intMAXTX = 10
        intCTR = 0
        intCTR2 = 0
        InviaSingleUDP = False
        Do
            ' A pending poll turns this pass into ?/ and remembers, through blnGiaD, that its 00
            ' reply is not the caller's answer.
            If blnIN = False Then
                blnGiaD = False
            Else
                blnIN = False
                blnGiaD = True
                cComando = "?/"
            End If
            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False
            If cComando.Length > 0 Then
                If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                    cComando &= "/"
                End If
                cComando = PrimoCarattere & cComando
                ' Framing uses the shared ComandoSF20 result, so the prefix and slash must be in
                ' place before this call.
                CompletaSF20(cComando)
                cComando = ComandoSF20
                byMessage = Encoding.Default.GetBytes(cComando)
                Try
                    RXUdpClient.Connect(IPprint, PortaUDP)
                    ' Probe phase: for example, a NAK followed by an ACK costs one retry (intCTR2
                    ' goes to 1, with a 50 ms pause) and then leaves the loop.
                    While True
                        lngDBLEN = 0
                        blnOUT = False
                        WaitRispostaUDP = True
                        RXbufferUDP = ""
                        dtI = Date.Now
                        RXUdpClient.Send(dataACKTX, 1)
                        While WaitRispostaUDP
                            If RXUdpClient.Available > 0 Then
                                byAccetto = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP = New String(Encoding.Default.GetChars(byAccetto))
                                If RXbufferUDP.Length = 1 Then
                                    If RXbufferUDP = Chr(21) Then
                                        RispostaUDP = "NAK"
                                        WaitRispostaUDP = False
                                    ElseIf RXbufferUDP = Chr(6) Then
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                    Else
                                        RispostaUDP = "ERR"
                                        WaitRispostaUDP = False
                                    End If
                                Else
                                    RispostaUDP = "ERR"
                                    WaitRispostaUDP = False
                                End If
                            End If
                            If lngTimeOutSeq > 0 Then
                                dtF = Date.Now
                                tSpan = dtF.Subtract(dtI)
                                lngDBLEN = CType((tSpan.Minutes * 60 * 1000) + (tSpan.Seconds * 1000) + (tSpan.Milliseconds), Long)
                                If lngDBLEN >= lngTimeOutSeq Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    RispostaUDP = ""
                                    blnOUT = True
                                End If
                            End If
                        End While
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            If intCTR2 = intMAXTX Then
                                InviaSingleUDP = False
                                RispostaSingleCMD = ""
                                Exit Function
                            Else
                                intCTR2 += 1
                                Thread.Sleep(50)
                            End If
                        Else
                            Exit While
                        End If
                    End While
                    ' A probe timeout ends the call with False and an empty reply.
                    If blnOUT Then
                        blnOUT = False
                        InviaSingleUDP = False
                        RispostaSingleCMD = ""
                        Exit Do
                    End If
                    'Invio messaggio
                    'attendo risposta
                    'se trovo -ACK -NAK leggio se timeout ok  riparto
                    Do
                        WaitRispostaUDP = True
                        WaitRispostaComandoUDP = True
                        RXbufferUDP = ""
                        dtI = Date.Now
                        RXUdpClient.Send(byMessage, byMessage.Length)
                        lngDBLEN = 0
                        blnOUT = False
                        ' Loops until both the ACK and the reply frame are seen, a NAK arrives, or
                        ' the 45 s limit passes.
                        While WaitRispostaUDP Or WaitRispostaComandoUDP
                            If RXUdpClient.Available > 0 Then
                                byAccetto = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP &= New String(Encoding.Default.GetChars(byAccetto))
                                ' Complete frame: the stored reply loses any leading ACK, one more
                                ' leading character and the last three characters, the final one
                                ' being Chr(3).
                                If RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1) = Chr(3) Then
                                    If RXbufferUDP.Substring(0, 1) = Chr(6) Then
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                        RXbufferUDP = RXbufferUDP.Substring(1)
                                    End If
                                    RispostaComandoUDP = RXbufferUDP
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)
                                    RXbufferUDP = ""
                                    RispostaUDP = ""
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                Else
                                    If RXbufferUDP.Substring(0, 1) = Chr(6) Then
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                        If RXbufferUDP.Length = 1 Then
                                            RXbufferUDP = ""
                                        Else
                                            RXbufferUDP = RXbufferUDP.Substring(1)
                                        End If
                                    ElseIf RXbufferUDP.Substring(0, 1) = Chr(21) Then
                                        RispostaUDP = "NAK"
                                        WaitRispostaUDP = False
                                        WaitRispostaComandoUDP = False
                                        RXbufferUDP = ""
                                    End If
                                End If
                            End If
                            If lngTimeOutTX > 0 Then
                                dtF = Date.Now
                                tSpan = dtF.Subtract(dtI)
                                lngDBLEN = CType((tSpan.Minutes * 60 * 1000) + (tSpan.Seconds * 1000) + (tSpan.Milliseconds), Long)
                                If lngDBLEN >= lngTimeOutTX Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    blnOUT = True
                                End If
                            End If
                        End While
                        ' A NAK causes the same command bytes to be resent after 50 ms, counting
                        ' against intCTR.
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            RispostaUDP = ""
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = ""
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                        Else
                            Exit Do
                        End If
                    Loop
                    ' A command timeout also ends with False, and no ACK byte is sent back.
                    If blnOUT Then
                        blnOUT = False
                        RispostaUDP = ""
                        InviaSingleUDP = False
                        RispostaSingleCMD = ""
                        Exit Do
                    End If
                    ' Tells the printer the reply was received; this happens before the status
                    ' code decides whether to retry.
                    RXUdpClient.Send(dataACKRX, 1)
                    Dim cRisposta As String
                    Dim cCodice As String
                    Dim cCodice2 As String
                    Dim cCodice3 As String
                    cRisposta = RispostaComandoUDP
                    cCodice = cRisposta.Substring(0, 2)
                    cCodice2 = ""
                    cCodice3 = ""
                    ' Status dispatch: 00 succeeds unless it answers a ?/ poll, 1A resends the
                    ' original, the cPaperEnd, cSpoOpen and cDispNok codes (2C, 33 and 61 from
                    ' Load) switch to ?/ polling, and 52 depends on ModelloNewFW.
                    Select Case cCodice
                        Case "00"
                            If blnGiaD = False Then
                                RispostaSingleCMD = cRisposta
                                InviaSingleUDP = True
                                Exit Function
                            Else
                                blnIN = False
                                blnGiaD = False
                                ' The condition has cleared, so the original command saved at
                                ' entry goes out again.
                                cComando = cCMDORG
                                Continue Do
                            End If
                        Case "1A"
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = "1A"
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = False
                            blnGiaD = False
                            cComando = cCMDORG
                            Continue Do
                        Case cPaperEnd
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = cPaperEnd
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ' The next pass polls with ?/ instead of repeating the original
                            ' command.
                            blnIN = True
                            blnGiaD = False
                            Continue Do
                        Case cSpoOpen
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = cSpoOpen
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = True
                            blnGiaD = False
                            Continue Do
                        Case cDispNok
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = cDispNok
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = True
                            blnGiaD = False
                            Continue Do
                        Case "52"
                            If ModelloNewFW = False Then
                                RispostaSingleCMD = cRisposta
                                InviaSingleUDP = True
                                ' With ModelloNewFW False, 52 counts as success and
                                ' AltreChiusureInData is raised.
                                AltreChiusureInData = True
                                Exit Function
                            End If
                            InviaSingleUDP = False
                            RispostaSingleCMD = "52"
                            Exit Function
                        Case "53"
                            InviaSingleUDP = False
                            RispostaSingleCMD = "53"
                            Exit Function
                        Case Else
                            InviaSingleUDP = False
                            RispostaSingleCMD = cCodice
                            Exit Function
                    End Select
                Catch ex As Exception
                    ' Socket errors, including a missing RXUdpClient, end with False and an empty
                    ' reply.
                    InviaSingleUDP = False
                    RispostaSingleCMD = ""
                    Exit Function
                End Try
            End If
            Exit Do
        Loop
    End Function

End Class
