Imports System.IO.Ports
Imports System.Net.Sockets

Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ASCII control characters of the printer protocol: ACK and NAK are single-character replies
    ''' to a sent frame, and ETX closes each frame built by CompletaSF20 and each reply parsed in
    ''' this file.
    ''' </summary>
    Private Const ACK As String = ChrW(6)
    Private Const NAK As String = ChrW(21)
    Private Const ETX As String = ChrW(3)

    'Variabili per interpretazione risposte
    Private cPaperEnd As String
    Private cSpoOpen As String
    Private cDispNok As String

    ''' <summary>
    ''' TCP connection opened by ApriTCPIP and closed on any TCP failure or when the form closes, so
    ''' the next send reconnects.
    ''' </summary>
    Private client1 As TcpClient
    ''' <summary>
    ''' Characters received on the serial port build up here across DataReceived events. The buffer
    ''' is cleared once a whole reply is recognised: a lone ACK or NAK, or a frame ending in ETX.
    ''' </summary>
    Private RXbufferRS232 As String
    ''' <summary>
    ''' Two-digit checksum text last computed by CompletaSF20.
    ''' </summary>
    Private CKbyte As String

    Private Sub UsoComeECR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Init Form Uso come ECR
        linit = True

        Me.Text = "telreRio versione " + AppVersion + " - Uso come ECR"

        SetPanel1()

        ' Single-byte control codes: ACK (6), ENQ (5) and CAN (24).
        bACK = New Byte() {6}
        bENQ = New Byte() {5}
        bCAN = New Byte() {24}

        cPaperEnd = "2C"
        cSpoOpen = "33"
        cDispNok = "61"

        ' The form starts with no serial or TCP link marked active and with empty receive buffers.
        COMattiva = False
        ServizioTCPattivo = False
        RXbufferRS232 = ""
        RXbufferUDP = ""

        ' For UDP the receiving client is bound to PortaUDP as soon as the form loads. If the port
        ' cannot be bound, the error is ignored and the form still opens.
        If CommType = 2 Then
            Try
                RXUdpClient = New UdpClient(PortaUDP)
            Catch ex As Exception
            End Try
        End If

        ComboBox1.Items.Clear()
        ' Index 0 is a blank entry. It is the default that ApriResoAnnullo restores each time the
        ' panel opens.
        ComboBox1.Items.Add("")
        ComboBox1.Items.Add("N1 - Escluse ex art. 15")
        ComboBox1.Items.Add("N2 - Non soggette")
        ComboBox1.Items.Add("N3 - Non imponibili")
        ComboBox1.Items.Add("N4 - Esenti")
        ComboBox1.Items.Add("N5 - Regime del margine")
        ComboBox1.Items.Add("N6 - Inversione contabile")
        ComboBox1.SelectedIndex = 0

        LockKey = False
        Tastieragenerica = False
        ' The form starts with every panel hidden and no button highlighted.
        ChiudiPannelliECR(1)
        TastoSeloECR = 0
        SettaColoreTastiECR()

        ' Timer2 stays off after loading; Button16_Click turns it on again after a send.
        Timer2.Enabled = False
        linit = False
    End Sub

    ''' <summary>
    ''' Releases the link this form opened, then shows Main again, which restarts its own link.
    ''' </summary>
    Private Sub UsoComeECR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Timer2 is stopped first so it cannot fire while the link is being torn down. CommType
        ' picks the link: 1 serial, 2 UDP, anything else TCP. Any close error is ignored, so Main
        ' is shown in every case.
        Timer2.Enabled = False
        Try
            If CommType = 1 Then
                If SerialPort1.IsOpen Then SerialPort1.Close()
            ElseIf CommType = 2 Then
                RXUdpClient.Close()
            Else
                ServizioTCPattivo = False
                netstream.Close()
                client1.Close()
            End If
        Catch ex As Exception
        End Try
        RestartComunicazione = True
        Main.Show()
    End Sub

    Private Sub SetPanel1()
        ' Copies the header labels saved in SalvaLabel1, SalvaLabel2 and SalvaLabel327. The
        ' firmware line appears only when VersioneFW is non-empty.
        Label1.Text = SalvaLabel1
        Label2.Text = SalvaLabel2
        Label327.Text = SalvaLabel327
        Label223.Text = ""
        If VersioneFW.Length > 0 Then
            Label223.Text = "Versione FW: " & VersioneFW
        End If
    End Sub

    ''' <summary>
    ''' TastoSeloECR selects the highlighted button: 1 Button14 (reso), 2 Button15 (annullo),
    ''' 4 Button4, 5 Button5, 7 Button7, 8 Button20, 0 none.
    ''' </summary>
    Private Sub SettaColoreTastiECR()
        ' Every button is first reset to the normal colours, so changing the selection never
        ' leaves two buttons highlighted. A value with no mapped button, such as 3 or 6, leaves
        ' all six unhighlighted.
        For Each Tasto As Button In New Button() {Button14, Button15, Button4, Button5, Button7, Button20}
            Tasto.BackColor = Color.FromArgb(60, 60, 59)
            Tasto.ForeColor = Color.FromArgb(54, 169, 225)
        Next
        Dim Selo As Button = Nothing
        If TastoSeloECR = 1 Then
            Selo = Button14
        ElseIf TastoSeloECR = 2 Then
            Selo = Button15
        ElseIf TastoSeloECR = 4 Then
            Selo = Button4
        ElseIf TastoSeloECR = 5 Then
            Selo = Button5
        ElseIf TastoSeloECR = 7 Then
            Selo = Button7
        ElseIf TastoSeloECR = 8 Then
            Selo = Button20
        End If
        If Selo IsNot Nothing Then
            Selo.BackColor = Color.LightGray
            Selo.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Hides and disables the keypads (Panel3, Panel6), the lottery panel (Panel7) and the
    ''' reso/annullo panel (Panel2).
    ''' </summary>
    Private Sub ChiudiPannelliECR(ByVal nPan As Integer)
        ' Both Enabled and Visible are cleared, so a hidden panel cannot take focus or input.
        Panel3.Enabled = False
        Panel3.Visible = False

        Panel6.Enabled = False
        Panel6.Visible = False

        Panel7.Enabled = False
        Panel7.Visible = False

        Panel2.Enabled = False
        Panel2.Visible = False
    End Sub

    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click 'RESO MERCE
        ApriResoAnnullo(1)
    End Sub

    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click 'ANNULLO
        ApriResoAnnullo(2)
    End Sub

    ''' <summary>
    ''' Opens the reso (1) or annullo (2) panel with empty fields; Button19 sends it.
    ''' </summary>
    Private Sub ApriResoAnnullo(ByVal nTasto As Integer)
        ' The click sound plays before the LockKey test, so a press during a send still sounds but
        ' changes nothing.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey Then Exit Sub

        ChiudiPannelliECR(1)
        TastoSeloECR = nTasto
        SettaColoreTastiECR()

        linit = True
        If nTasto = 1 Then
            Label5.Text = "RESO MERCE"
        Else
            Label5.Text = "ANNULLO"
        End If
        ' All sixteen fields, both check boxes, the radio choice, the nature combo and the date go
        ' back to empty or default on every opening. Nothing from a previous reso or annullo
        ' carries over.
        For Each Campo As TextBox In New TextBox() {TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10, TextBox11, TextBox12, TextBox13, TextBox14, TextBox15, TextBox16, TextBox17}
            Campo.Text = ""
        Next
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        TextBox2.Enabled = False
        TextBox3.Enabled = False
        RadioButton1.Checked = True
        ComboBox1.SelectedIndex = 0
        DateTimePicker2.Value = Date.Now
        linit = False
        Panel2.Enabled = True
        Panel2.Visible = True
        TextBox5.Focus()
    End Sub

    ''' <summary>
    ''' Sends the lottery code typed in TextBox1 with I/code/0/. A code that is not 8 characters
    ''' is refused before anything is sent, as in the return/void form.
    ''' </summary>
    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey Then Exit Sub
        ' Trim is applied before counting, so surrounding spaces are ignored: " AB12CD34 " passes,
        ' "AB12CD3" does not.
        If TextBox1.Text.Trim.Length <> 8 Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Il Codice Lotteria presente sul Documento di Vendita deve essere di 8 caratteri!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            TextBox1.Focus()
            Exit Sub
        End If

        Dim Ok As Boolean = False
        Dim Invio As String = "I/" & TextBox1.Text.Trim & "/0/"
        Me.Cursor = Cursors.WaitCursor
        ' LockKey and the stopped Timer2 keep other key presses and the timer from starting
        ' another exchange while this one waits for its reply.
        LockKey = True
        Timer2.Enabled = False
        ' CommType chooses the sender as in FormClosing: 1 serial, 2 UDP, otherwise TCP. The reply
        ' is then read from RitornaCom.
        If CommType = 1 Then
            Ok = InviaUnoRS232(Invio)
        ElseIf CommType = 2 Then
            Ok = InviaUnoUDP(Invio)
        Else
            Ok = InviaUnoTCP(Invio)
        End If
        Me.Cursor = Cursors.Default
        If Ok = False Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Invio Codice Lotteria non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        ElseIf RitornaCom.Substring(0, 2) <> "00" Then
            DammiPostaction(RitornaCom.Substring(0, 2))
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Invio Codice Lotteria a stampante non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        Else
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Invio Codice Lotteria eseguito con successo!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            ChiudiPannelliECR(1)
            TastoSeloECR = 0
            SettaColoreTastiECR()
        End If
        ' Whatever the outcome, the keypad is unlocked and Timer2 restarts with a 200 ms interval.
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    Private Sub ApriTCPIP()
        Dim ErroreTCP As Boolean = False
        Try
            ' TcpClient(host, port) connects before returning and throws if it cannot. The port
            ' number is PortaUDP, the same one used for the UDP link.
            client1 = New TcpClient(IPprint, PortaUDP)
            System.Threading.Thread.Sleep(300)
            If client1.Connected = False Then
                ErroreTCP = True
            Else
                netstream = client1.GetStream()
            End If
        Catch ex As Exception
            ErroreTCP = True
        End Try
        ' ServizioTCPattivo ends True only when the connection succeeded and its stream was
        ' obtained.
        ServizioTCPattivo = False
        If ErroreTCP = False Then ServizioTCPattivo = True
    End Sub

    Private Sub ApriCOM()
        COMattiva = False
        With Me.SerialPort1
            Try
                ' An open port is closed first because its name and settings cannot be changed
                ' while it is open.
                If .IsOpen() Then
                    .Close()
                End If
                ' PortaCOM 3 gives COM3. If PortaSpeed does not convert to an integer, the Catch
                ' leaves COMattiva False.
                .PortName = "COM" & PortaCOM.ToString.Trim
                .BaudRate = CType(PortaSpeed.ToString.Trim, Integer)
                ' 8 data bits, no parity, one stop bit and no handshake; reads and writes give up
                ' after 500 ms.
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                .Handshake = Handshake.None
                .ReadTimeout = 500
                .WriteTimeout = 500
                ' A threshold of 1 raises DataReceived as soon as any byte arrives, so replies are
                ' assembled piece by piece in RXbufferRS232.
                .ReceivedBytesThreshold = 1
                .Open()
                COMattiva = True
            Catch ex As Exception
                COMattiva = False
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs on a serial-port thread, not the UI thread. It reports results only through the shared
    ''' RispostaRS232, RispostaComandoRS232 and wait flags that the sending code reads.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim buffer_att As String
        Try
            Do
                RXbufferRS232 = RXbufferRS232 & SerialPort1.ReadExisting()
                buffer_att = RXbufferRS232
                ' When only an ACK or NAK is expected, the whole buffer must be exactly that one
                ' character. Anything else, including an ACK followed by more data, is reported as
                ' ERR and discarded.
                If AspettoACKNAK = True Then ' aspetto solo ACK o NAK
                    If buffer_att = NAK Then
                        RispostaRS232 = "NAK"
                    ElseIf buffer_att = ACK Then
                        RispostaRS232 = "ACK"
                    Else
                        RispostaRS232 = "ERR"
                    End If
                    WaitRispostaRS232 = False
                    RXbufferRS232 = ""
                    Exit Sub
                End If
                ' Leading ACKs are consumed one per pass, each clearing WaitRispostaRS232, and the
                ' rest of the buffer is kept. For example, ACK STX ... ETX leaves STX ... ETX for
                ' the checks below.
                If buffer_att.Substring(0, 1) = ACK Then ' ACK ricevuto, attendo il messaggio lungo
                    RispostaRS232 = "ACK"
                    WaitRispostaRS232 = False
                    If buffer_att.Length = 1 Then
                        RXbufferRS232 = ""
                    Else
                        RXbufferRS232 = RXbufferRS232.Substring(1)
                    End If
                Else
                    Exit Do
                End If
            Loop
            ' A NAK at the start rejects the command: both wait flags drop and the buffer is
            ' discarded.
            If buffer_att.Substring(0, 1) = NAK Then
                RispostaRS232 = "NAK"
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
                RXbufferRS232 = ""
            End If
            ' A frame is complete only when its last character is ETX. Otherwise the buffer is
            ' kept and the next event appends to it.
            If buffer_att.Substring(buffer_att.Length - 1, 1) = ETX Then
                If buffer_att.Substring(0, 1) = ACK Then
                    RispostaRS232 = "ACK"
                    buffer_att = buffer_att.Substring(1)
                End If
                ' Dropping the first character (STX) and the last three (two checksum digits and
                ' ETX) leaves the payload: STX 00ABC 47 ETX gives 00ABC.
                RispostaComandoRS232 = buffer_att.Substring(1)
                RispostaComandoRS232 = RispostaComandoRS232.Substring(0, RispostaComandoRS232.Length - 3)
                RXbufferRS232 = ""
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends one framed command over TCP and waits up to TimeoutRisposta for a framed reply. On
    ''' success RitornaCom holds the payload; on any failure the connection is closed and RitornaCom
    ''' is emptied.
    ''' </summary>
    Private Function InviaUnoTCP_DCR(cCom As String) As Boolean
        Dim ReadBW As IO.BinaryWriter = Nothing
        Dim ReadBR As IO.BinaryReader = Nothing
        ' VB array bounds are inclusive, so this buffer holds 1537 bytes per read.
        Dim readNetwork(1536) As Byte
        Dim TempoPassato As Long = 0
        Dim ResponseDATA As String = ""
        Dim ResponseString As String = ""
        Dim FineStampa As Boolean = False
        Dim SerialDATAInBuffer As Boolean = False
        Dim Errore As Boolean = False
        Dim NRead As Long
        Dim Posizione As Integer

        ' ComandoSF20 is built before connecting, with PrimoCarattere placed ahead of the command
        ' text.
        CompletaSF20(PrimoCarattere & cCom)

        ' The connection is reused across calls and reopened only after a failure has marked it
        ' inactive.
        If ServizioTCPattivo = False Then
            ApriTCPIP()
            If ServizioTCPattivo = False Then
                GoTo FineTCP
            End If
        End If

        Try
            ReadBW = New IO.BinaryWriter(netstream)
            ReadBR = New IO.BinaryReader(netstream)
        Catch ex As Exception
            Errore = True
        End Try
        If Errore = True Then GoTo FineTCP

        Try
            If netstream.CanWrite Then
                ' Encoding.Default is used both for sending and for decoding, so characters
                ' outside ASCII depend on the machine's code page.
                Dim BYtoRead As Byte() = System.Text.Encoding.Default.GetBytes(ComandoSF20)
                ReadBW.Write(BYtoRead, 0, BYtoRead.Length)
            Else
                Errore = True
            End If

            If Not Errore Then
                If netstream.CanRead Then
                    Do
                        ' Checking DataAvailable avoids a blocking Read. Each pass sleeps 10 ms
                        ' and adds 10 to TempoPassato, so TimeoutRisposta counts milliseconds of
                        ' sleep; 3000 allows about 300 polls.
                        If netstream.DataAvailable Then
                            NRead = ReadBR.Read(readNetwork, 0, readNetwork.Length)
                            ' A Read that returns 0 means the remote side closed the connection.
                            If NRead = 0 Then
                                GoTo FineTCP
                            End If
                            ResponseDATA = ResponseDATA & System.Text.Encoding.Default.GetString(readNetwork, 0, CInt(NRead))
                            ResponseString = ResponseDATA
                            ' Data is collected until an ETX character appears.
                            If ResponseString.Contains(ETX) Then
                                ' Anything before STX, such as a leading ACK, is discarded; then
                                ' the two checksum digits and ETX are cut off.
                                Posizione = ResponseString.IndexOf(ChrW(2))
                                If Posizione > -1 Then
                                    ResponseString = ResponseString.Substring(Posizione + 1)
                                End If
                                ResponseString = ResponseString.Substring(0, ResponseString.Length - 3)
                                ' Payloads shorter than eight characters are treated as failures.
                                If ResponseString.Length < 8 Then
                                    GoTo FineTCP
                                End If
                                SerialDATAInBuffer = True
                            End If
                        End If
                        Threading.Thread.Sleep(10)
                        TempoPassato += 10
                        If TempoPassato >= TimeoutRisposta Then FineStampa = True
                    Loop Until FineStampa Or SerialDATAInBuffer
                    If FineStampa Then
                        GoTo FineTCP
                    End If
                    RitornaCom = ResponseString
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

' Reached on timeout, short reply, closed connection, setup error or a caught exception. Marking
' the service inactive makes the next call reconnect.
FineTCP:
        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try

        RitornaCom = ""
        Return False
    End Function

    ''' <summary>
    ''' Builds STX + cCom + checksum + ETX into ComandoSF20. The checksum sums the character codes
    ''' modulo 256, then keeps the value modulo 100 as two digits. For "AB": 65+66=131, 131 mod
    ''' 100=31, giving STX AB31 ETX; a sum of 5 would give 05.
    ''' </summary>
    Private Sub CompletaSF20(ByVal cCom As String)
        ComandoSF20 = Chr(2) + cCom
        Dim CK As Integer = 0
        Dim ii As Integer = 0

        For ii = 0 To cCom.Length - 1
            CK = CK + Asc(cCom.Substring(ii, 1))
            CK = CK Mod 256
        Next
        CK = CK Mod 100
        CKbyte = CK.ToString.Trim.PadLeft(2, "0")
        ComandoSF20 = ComandoSF20 + CKbyte + Chr(3)
    End Sub

End Class
