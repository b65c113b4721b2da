''' <summary>
''' Reads the printer's VAT rates, its 20 departments and its 20 payments, shows them in three
''' lists, and lets the user rewrite one department or one payment at a time. Load only arms Timer1.
''' The first tick opens the link chosen by CommType and fills Reparti and Pagamenti, which the
''' selection handlers and both write buttons then use. Every exchange runs InviaComando, then
''' InviaUno, then InviaTesto and RiceviRisposta, and leaves the unframed reply in the shared field
''' RitornaCom, so a caller must read it right after its own call and before it sends anything else.
''' A record can be written only after it has been read, because the write copies back the stored
''' fields that the text boxes do not show.
''' </summary>
Public Class Configurazione

    'Collegamento proprio: Main ha chiuso il suo prima di aprire questa finestra
    Private RXUdpClient As System.Net.Sockets.UdpClient
    ''' <summary>
    ''' Address Any with port 0 lets Receive accept a datagram from any sender. Receive writes the
    ''' sender's endpoint back into this field.
    ''' </summary>
    Private RemoteIpEndPoint As New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)
    Private client1 As System.Net.Sockets.TcpClient
    Private netstream As System.Net.Sockets.NetworkStream
    ''' <summary>
    ''' True only after ApriTCPIP got a connected stream. InviaUno clears it after a short or
    ''' missing reply, so the next TCP call connects again.
    ''' </summary>
    Private TCPIPattivo As Boolean
    ''' <summary>
    ''' CompletaSF20 writes ComandoSF20 and CKbyte, and InviaUno reads them straight after.
    ''' RitornaCom holds the reply of the last InviaUno, or "" when that call failed.
    ''' </summary>
    Private ComandoSF20 As String
    Private CKbyte As String
    Private RitornaCom As String
    ''' <summary>
    ''' DammiPostaction fills these two just before InviaComando puts them in its error message.
    ''' </summary>
    Private MsgCodice As String
    Private MsgDescrizione As String

    ''' <summary>
    ''' Data fields (after the 9-character header) of the last :/n/ and {/n/ replies, n = 1 to 20.
    ''' Nothing for a slot that was not read.
    ''' </summary>
    Private Reparti(19)() As String
    ''' <summary>
    ''' Index n - 1 matches row n - 1 of ListBox2 and ListBox3, and the selection handlers and write
    ''' buttons depend on that match.
    ''' </summary>
    Private Pagamenti(19)() As String

    Private Sub Configurazione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "telreRio versione " & AppVersion & " - Configurazione Stampante"
        ' Label8 is the status line. The tick fills it while reading, and the write buttons fill
        ' it after a confirmed write.
        Label8.Text = ""
        ' The printer is read on the first tick, 300 ms after Load, so the window is already shown.
        Timer1.Enabled = False
        Timer1.Interval = 300
        ' Turning the timer off and then on again makes the 300 ms count start here, whatever
        ' state the timer was in.
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the link of CommType and reads the VAT rates (e/), departments (:/n/) and payments
    ''' ({/n/), n = 1 to 20. The first failure stops the reading.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped first so the tick runs once. The DoEvents below would otherwise let
        ' another tick start a second, nested read.
        Timer1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Label8.Text = "Lettura configurazione in corso. Attendere..."
        ' DoEvents lets the cursor and the status text paint before the blocking reads tie up the
        ' UI thread.
        My.Application.DoEvents()

        ' CommType 1 is serial and 2 is UDP. Any other value opens TCP; InviaUno then sends raw
        ' text for 3 and framed text for the rest.
        If CommType = 1 Then
            ApriCOM()
        ElseIf CommType = 2 Then
            ApriUDP()
        Else
            ApriTCPIP()
        End If

        ' Each list is rebuilt with the placeholders "1" to "20", so LeggiReparto and
        ' LeggiPagamento can replace row n - 1 in place. A slot whose read never ran keeps its
        ' bare number, and its array entry stays Nothing.
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ListBox3.Items.Clear()
        For n As Integer = 1 To 20
            ListBox2.Items.Add(n.ToString)
            ListBox3.Items.Add(n.ToString)
        Next

        ' ok links all 41 reads. Once one fails, the loops still run but send nothing. For
        ' example, if :/5/ fails, departments 6 to 20 and all payments stay as bare numbers, and
        ' only one error box is shown.
        Dim ok As Boolean = InviaComando("e/")
        ' Substring(9) drops the reply header, and Split("/") yields the rate fields. The call is
        ' overridable, so a derived form can show a different number of rates from the same reply.
        If ok = True Then MostraAliquote(RitornaCom.Substring(9).Split("/"))
        For n As Integer = 1 To 20
            If ok = True Then ok = LeggiReparto(n)
        Next
        For n As Integer = 1 To 20
            If ok = True Then ok = LeggiPagamento(n)
        Next

        ' No summary is shown here, because InviaComando already reported any failure.
        Label8.Text = ""
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Old firmware: e/ returns five rates. ConfigurazioneN shows the twelve of new firmware.
    ''' </summary>
    Protected Overridable Sub MostraAliquote(ByVal Dati() As String)
        ' Dati must hold at least five fields. The items are numbered from 1, which matches the
        ' 1-based rate number that department field 1 refers to.
        For i As Integer = 0 To 4
            ListBox1.Items.Add((i + 1).ToString & ") " & Dati(i) & " %")
        Next
    End Sub

    ''' <summary>
    ''' What follows the department fields in N/: nothing on old firmware (ScriviConfigurazioni,
    ''' Tecnico.6).
    ''' </summary>
    Protected Overridable Function FineComandoReparto() As String
        ' An empty result makes N/ end right after the "/" that follows field 11. A derived form
        ' can return more fields to append after it.
        Return ""
    End Function

    ''' <summary>
    ''' :/n/ fields: 0 description, 1 VAT rate number (1-based in the list of e/), 2 category,
    ''' 3 price, 4 maximum, 5 second price, 6 flags, 7-10 the counters, 11 nature.
    ''' </summary>
    Private Function LeggiReparto(ByVal n As Integer) As Boolean
        ' InviaComando has already shown the error, so this method only reports the failure to its
        ' caller.
        If InviaComando(":/" & n.ToString & "/") = False Then Return False
        ' The new fields replace the old ones for this slot, so after a write followed by a
        ' read-back, the stored copy is what the printer now holds.
        Reparti(n - 1) = RitornaCom.Substring(9).Split("/")
        ' Assigning Items(n - 1) changes the text of the row in place. The row shows number,
        ' description, rate number and price, which needs at least four fields.
        ListBox2.Items(n - 1) = n.ToString & " - " & Reparti(n - 1)(0) & " - IVA " & Reparti(n - 1)(1) & " - " & Reparti(n - 1)(3)
        Return True
    End Function

    ''' <summary>
    ''' {/n/ fields: 0 name, 1 code, 3 percentage, 4 type, 6 description, 8 subtype.
    ''' </summary>
    Private Function LeggiPagamento(ByVal n As Integer) As Boolean
        ' This follows the same pattern as LeggiReparto: the error is already shown, and the
        ' caller only stops.
        If InviaComando("{/" & n.ToString & "/") = False Then Return False
        ' This replaces the stored payment for slot n, which Button2 later uses for every field
        ' except the name.
        Pagamenti(n - 1) = RitornaCom.Substring(9).Split("/")
        ' The row shows only the number and field 0, the name.
        ListBox3.Items(n - 1) = n.ToString & " - " & Pagamenti(n - 1)(0)
        Return True
    End Function

    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
        ' SelectedIndex is -1 while nothing is selected, and an unread slot is Nothing. Both cases
        ' leave the text boxes unchanged.
        If ListBox2.SelectedIndex < 0 OrElse Reparti(ListBox2.SelectedIndex) Is Nothing Then Exit Sub
        ' Only description, VAT rate number and price can be edited. Button1 writes every other
        ' field back exactly as it was read.
        TextBox1.Text = Reparti(ListBox2.SelectedIndex)(0)
        TextBox2.Text = Reparti(ListBox2.SelectedIndex)(1)
        TextBox3.Text = Reparti(ListBox2.SelectedIndex)(3)
    End Sub

    Private Sub ListBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox3.SelectedIndexChanged
        If ListBox3.SelectedIndex < 0 OrElse Pagamenti(ListBox3.SelectedIndex) Is Nothing Then Exit Sub
        ' The name is the only editable payment field.
        TextBox4.Text = Pagamenti(ListBox3.SelectedIndex)(0)
    End Sub

    ''' <summary>
    ''' Writes the selected department with N/: the fields in the order :/n/ returns them, without the
    ''' counters, with the description, VAT rate number and price from the text boxes; then reads it
    ''' back.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' With no selection, SelectedIndex + 1 is 0, and the check below catches that case.
        Dim n As Integer = ListBox2.SelectedIndex + 1
        If n = 0 OrElse Reparti(n - 1) Is Nothing Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare nella Lista il reparto da modificare.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If
        ' The write is assembled from Campi and the text boxes. Field 0 comes from TextBox1, 1
        ' from TextBox2, 2 is kept, 3 comes from TextBox3, then 4, 5, 6 and 11 are kept, and
        ' counters 7 to 10 are skipped. Campi must therefore hold at least twelve fields. Example:
        ' department 3 edited to "BAR", rate 1, price 1.50 gives "N/3/BAR/1/" + field 2 + "/1.50/"
        ' and so on.
        Dim Campi() As String = Reparti(n - 1)
        ' "/" separates the fields, so it is written as "~" as ScriviConfigurazioni does.
        Dim Comando As String = "N/" & n.ToString & "/" & TextBox1.Text.Trim.Replace("/", "~") & "/" & TextBox2.Text.Trim & "/" & Campi(2) & "/" & TextBox3.Text.Trim & "/" & Campi(4) & "/" & Campi(5) & "/" & Campi(6) & "/" & Campi(11) & "/" & FineComandoReparto()

        ' The status is cleared before the write, so an earlier success message cannot stay on
        ' screen after this write fails.
        Me.Cursor = Cursors.WaitCursor
        Label8.Text = ""
        ' The record is read back only after N/ answers "00". The success text appears only if the
        ' read-back also succeeds, so the label confirms what the printer now returns.
        If InviaComando(Comando) = True Then
            If LeggiReparto(n) = True Then Label8.Text = "Reparto " & n.ToString & " scritto nella stampante."
            ' This puts the selection back on the row that was just written.
            ListBox2.SelectedIndex = n - 1
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes the selected payment with E/ in the format of ScriviConfigurazioni (Tecnico.6): name,
    ''' 4-character code, "1.00", percentage, type, description, subtype; all but the name as {/n/
    ''' returned them. Then reads it back.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' With no selection, n is 0, which the check below rejects.
        Dim n As Integer = ListBox3.SelectedIndex + 1
        If n = 0 OrElse Pagamenti(n - 1) Is Nothing Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare nella Lista il pagamento da modificare.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If
        Dim Campi() As String = Pagamenti(n - 1)
        ' "/" separates the fields, so it becomes "~" before the length limit is applied. A
        ' replaced "/" therefore counts as one character of the limit.
        Dim Nome As String = TextBox4.Text.Trim.Replace("/", "~")
        ' Names are limited to 25 characters on Hydra, RT30 and DCR and to 15 on the others.
        If Modello.ToUpper().Contains("HYDRA") = True Or Modello.ToUpper().Contains("RT30") = True Or Modello.ToUpper().Contains("DCR") = True Then
            If Nome.Length > 25 Then Nome = Nome.Substring(0, 25)
        Else
            If Nome.Length > 15 Then Nome = Nome.Substring(0, 15)
        End If
        ' The code is padded with spaces and then cut, so it is exactly four characters: "AB"
        ' becomes "AB  " and "ABCDEF" becomes "ABCD". Fields 2, 5 and 7 are not written, "1.00" is
        ' fixed, and Campi must hold at least nine fields.
        Dim Comando As String = "E/" & n.ToString & "/" & Nome & "/" & Campi(1).PadRight(4, " "c).Substring(0, 4) & "/1.00/" & Campi(3) & "/" & Campi(4) & "/" & Campi(6) & "/" & Campi(8) & "/"

        Me.Cursor = Cursors.WaitCursor
        Label8.Text = ""
        If InviaComando(Comando) = True Then
            If LeggiPagamento(n) = True Then Label8.Text = "Pagamento " & n.ToString & " scritto nella stampante."
            ListBox3.SelectedIndex = n - 1
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Close raises FormClosing, which releases the link and brings Main back.
        Close()
    End Sub

    ''' <summary>
    ''' Releases this window's link; Main restarts its own when shown, because RestartComunicazione
    ''' is set.
    ''' </summary>
    Private Sub Configurazione_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' One Try covers every release, so a failure while closing is ignored, and the flag and
        ' Main.Show below still run.
        Try
            If CommType = 1 Then
                ' The serial port is closed only if it is open.
                If SerialPort1.IsOpen = True Then SerialPort1.Close()
            ElseIf CommType = 2 Then
                RXUdpClient.Close()
            Else
                ' The stream is closed before the client that owns it.
                netstream.Close()
                client1.Close()
            End If
        Catch ex As Exception
        End Try
        RestartComunicazione = True
        Main.Show()
    End Sub

    ''' <summary>
    ''' Sends cCom; a busy reply "1A" is sent again up to ten times, 50 ms apart (Tecnico.7). True only
    ''' for "00". Otherwise a missing reply, or the printer's code through DammiPostaction, is shown.
    ''' </summary>
    Private Function InviaComando(ByVal cCom As String) As Boolean
        ' With 10 retries the loop sends at most eleven times: the first send plus ten resends,
        ' with about 500 ms of pauses in total besides the reply waits.
        Dim NRitenti As Integer = 10
        Do
            ' A missing reply is not retried. Only the busy status "1A" leads to a resend.
            If InviaUno(cCom) = False Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Nessuna risposta dalla stampante RT al comando " & cCom & " Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Return False
            End If
            ' The loop ends on any status other than "1A", or when the retries run out. A last
            ' "1A" then falls through and is reported as an error below.
            If RitornaCom.Substring(0, 2) <> "1A" Or NRitenti = 0 Then Exit Do
            NRitenti -= 1
            Threading.Thread.Sleep(50)
        Loop
        ' Every status other than "00" is an error here, including a busy reply that is still
        ' there after the last retry.
        If RitornaCom.Substring(0, 2) <> "00" Then
            ' InviaUno returns True only for replies of at least 8 characters, so the first two
            ' characters, the hexadecimal status, always exist here.
            DammiPostaction(RitornaCom.Substring(0, 2))
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Comando " & cCom & " non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione, MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Return False
        End If
        Return True
    End Function

    Private Sub ApriCOM()
        Try
            ' Closing first lets ApriCOM run again with fresh settings; InviaUno calls it whenever
            ' the port is found closed.
            If SerialPort1.IsOpen() Then SerialPort1.Close()
            ' The port name is "COM" followed by PortaCOM, for example "COM3" when PortaCOM is 3.
            SerialPort1.PortName = "COM" & PortaCOM.ToString.Trim
            ' Text in PortaSpeed that is not a number makes CType throw. The catch below then
            ' leaves the port closed, and InviaUno tries ApriCOM again on its next call.
            SerialPort1.BaudRate = CType(PortaSpeed.ToString.Trim, Integer)
            SerialPort1.Parity = IO.Ports.Parity.None
            SerialPort1.DataBits = 8
            SerialPort1.StopBits = IO.Ports.StopBits.One
            SerialPort1.Handshake = IO.Ports.Handshake.None
            ' The 500 ms timeouts bound a blocking Write. Reading uses ReadExisting, which does
            ' not wait.
            SerialPort1.ReadTimeout = 500
            SerialPort1.WriteTimeout = 500
            ' If Open fails, the error is swallowed. The next InviaTesto then throws inside
            ' InviaUno's Try, and the user sees the "no reply" message.
            SerialPort1.Open()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ApriUDP()
        Try
            ' This binds the local port PortaUDP, the same number that InviaUno connects to on the
            ' printer. If the bind fails, RXUdpClient stays Nothing, so the later Connect throws
            ' and InviaUno returns False.
            RXUdpClient = New System.Net.Sockets.UdpClient(PortaUDP)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ApriTCPIP()
        TCPIPattivo = False
        Try
            ' The constructor connects synchronously. A refused or unreachable host throws, and
            ' TCPIPattivo stays False.
            client1 = New System.Net.Sockets.TcpClient(IPprint, PortaUDP)
            ' After the 300 ms pause, Connected is checked before the stream is taken.
            System.Threading.Thread.Sleep(300)
            If client1.Connected = True Then
                netstream = client1.GetStream()
                ' This is the only place that sets TCPIPattivo to True.
                TCPIPattivo = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends one command and leaves the reply, without framing, in RitornaCom. RS232 and UDP: CAN,
    ''' ENQ, ACK awaited, framed command, reply, ACK (as InviaUnoRS232 / InviaUnoUDP). TCP: the raw
    ''' command and the first read as the whole reply (InviaUnoTCP). TCP DCR: the framed command and
    ''' the reply up to ETX (InviaUnoTCP_DCR). False when no reply of at least 8 characters arrives
    ''' within TimeoutRisposta; a failed TCP link is closed so that the next call opens it again.
    ''' </summary>
    Private Function InviaUno(ByVal cCom As String) As Boolean
        ' PrimoCarattere is added before framing, so it is included in the checksum.
        Dim comando As String = PrimoCarattere & cCom
        RitornaCom = ""
        ' Only CommType 3 sends the command raw. Every other type gets STX, checksum and ETX.
        If CommType <> 3 Then
            CompletaSF20(comando)
            comando = ComandoSF20
        End If
        Try
            If CommType = 1 Or CommType = 2 Then
                If CommType = 1 Then
                    ' A port closed by an earlier failure is reopened here before each command.
                    If SerialPort1.IsOpen = False Then ApriCOM()
                    ' The serial link always sends three CAN characters before ENQ. UDP sends one
                    ' only when InviaCAN is 1.
                    InviaTesto(ChrW(24) & ChrW(24) & ChrW(24))
                Else
                    ' Connect sets the default remote endpoint, which every Send without an
                    ' address then uses.
                    RXUdpClient.Connect(IPprint, PortaUDP)
                    If InviaCAN = 1 Then InviaTesto(ChrW(24))
                End If
                InviaTesto(ChrW(5))
                ' The command is sent only if the reply to ENQ is exactly ACK. A NAK or any other
                ' text leaves RitornaCom as "".
                If RiceviRisposta(True) = ChrW(6) Then
                    InviaTesto(comando)
                    RitornaCom = RiceviRisposta(False)
                    ' ACK is sent back only when a frame actually arrived.
                    If RitornaCom.Length > 0 Then InviaTesto(ChrW(6))
                End If
            Else
                ' TCP connects on demand, which covers both the first call and the call after a
                ' failure closed the link.
                If TCPIPattivo = False Then ApriTCPIP()
                If TCPIPattivo = True Then
                    InviaTesto(comando)
                    RitornaCom = RiceviRisposta(False)
                End If
            End If
        Catch ex As Exception
            ' Any exception counts as a missing reply and goes to the length check below.
            RitornaCom = ""
        End Try
        ' Replies shorter than 8 characters count as failures, so callers can take the
        ' two-character status without checking the length.
        If RitornaCom.Length < 8 Then
            ' Only TCP links, CommType above 2, are closed here. The serial port and the UDP
            ' socket stay open for the next call.
            If CommType > 2 Then
                TCPIPattivo = False
                Try
                    netstream.Close()
                    client1.Close()
                Catch ex As Exception
                End Try
            End If
            RitornaCom = ""
            Return False
        End If
        Return True
    End Function

    Private Sub InviaTesto(ByVal Testo As String)
        ' Encoding.Default turns each control character into one byte, so the framing bytes go out
        ' unchanged.
        Dim b() As Byte = System.Text.Encoding.Default.GetBytes(Testo)
        If CommType = 1 Then
            SerialPort1.Write(b, 0, b.Length)
        ElseIf CommType = 2 Then
            RXUdpClient.Send(b, b.Length)
        Else
            netstream.Write(b, 0, b.Length)
        End If
    End Sub

    ''' <summary>
    ''' Waits up to TimeoutRisposta. SoloACK: the first byte (ACK or NAK to the ENQ). Raw TCP: the
    ''' first data read. Otherwise the frame up to ETX, cut after the first STX and without the
    ''' checksum and ETX. A NAK to the command or the timeout gives "".
    ''' </summary>
    Private Function RiceviRisposta(ByVal SoloACK As Boolean) As String
        Dim Buffer As String = ""
        Dim dati(1536) As Byte
        Dim n As Integer
        Dim dataInizio As DateTime = DateTime.Now
        Do While DateTime.Now.Subtract(dataInizio).TotalMilliseconds < TimeoutRisposta
            If CommType = 1 Then
                ' ReadExisting returns whatever is buffered without blocking. The loop polls again
                ' every 10 ms until the deadline.
                Buffer = Buffer & SerialPort1.ReadExisting()
            ElseIf CommType = 2 Then
                ' Receive returns one datagram and is called only when Available shows data, so it
                ' does not block.
                If RXUdpClient.Available > 0 Then Buffer = Buffer & System.Text.Encoding.Default.GetString(RXUdpClient.Receive(RemoteIpEndPoint))
            ElseIf netstream.DataAvailable Then
                n = netstream.Read(dati, 0, dati.Length)
                ' A read of 0 bytes means the printer closed the connection, so the wait ends at
                ' once and returns "".
                If n = 0 Then Exit Do
                Buffer = Buffer & System.Text.Encoding.Default.GetString(dati, 0, n)
            End If
            If Buffer.Length > 0 Then
                ' In ACK mode and on raw TCP, whatever arrives first is returned, even if it is
                ' only part of the reply.
                If SoloACK Or CommType = 3 Then Return Buffer
                ' A NAK on its own ends the wait early, with "".
                If Buffer = ChrW(21) Then Exit Do
                If Buffer.Contains(ChrW(3)) Then
                    ' Example: STX + "00" + data + "42" + ETX is cut after STX, and then the last
                    ' three characters, "42" and ETX, are dropped, leaving "00" + data. When there
                    ' is no STX, IndexOf gives -1, and +1 keeps the whole buffer.
                    Buffer = Buffer.Substring(Buffer.IndexOf(ChrW(2)) + 1)
                    ' A frame with fewer than three characters after STX is treated like no reply.
                    If Buffer.Length < 3 Then Return ""
                    Return Buffer.Substring(0, Buffer.Length - 3)
                End If
            End If
            ' The 10 ms sleep stops the polling from spinning at full CPU.
            System.Threading.Thread.Sleep(10)
        Loop
        Return ""
    End Function

    ''' <summary>
    ''' STX + command + two-digit checksum + ETX, as CompletaSF20 in Main.15.
    ''' </summary>
    Private Sub CompletaSF20(ByVal cCom As String)
        Dim k As Integer
        Dim ndx As Integer
        ComandoSF20 = ChrW(2) & cCom
        ndx = 0
        ' The checksum adds the character codes of the command, without STX, keeping the sum below
        ' 256 at each step, then takes it mod 100. For the text "e/" alone: 101 + 47 = 148, and
        ' 148 mod 100 = 48, which gives "48".
        For k = 0 To cCom.Length - 1
            ndx = ndx + Asc(cCom.Substring(k, 1))
            ndx = ndx Mod 256
        Next
        ndx = ndx Mod 100
        ' PadLeft always makes two digits, so a sum of 5 becomes "05" and the frame keeps its
        ' fixed length before ETX.
        CKbyte = ndx.ToString.Trim.PadLeft(2, "0")
        ComandoSF20 = ComandoSF20 & CKbyte & ChrW(3)
    End Sub

    ''' <summary>
    ''' Turns a two-digit hexadecimal status into MsgCodice (decimal) and MsgDescrizione. "1A" gives
    ''' 26, "Stampante Busy". "2C", "33" and "61", the codes held in cPaperEnd, cSpoOpen and
    ''' cDispNok, give 44, 51 and 97.
    ''' </summary>
    Private Sub DammiPostaction(cNum As String)
        ' Convert.ToInt32 with base 16 throws on text that is not hexadecimal. Callers pass only
        ' two-character codes.
        Dim Codice As Long = Convert.ToInt32(cNum, 16)
        ' Every listed code sets Descrizione, and Case Else covers the rest, so it is never left
        ' empty.
        Dim Descrizione As String = ""
        Dim tipoerr As Integer = 0
        ' The selection uses the decimal value. Example: "08" gives 8, "Il reparto non esiste",
        ' and "0C" gives 12, "Pagamento inesistente"; both can follow a department or payment
        ' write. Two hexadecimal digits cannot exceed 255.
        Select Case Codice
            ' InviaComando never calls this for "00", but code 0 is still mapped.
            Case 0
                Descrizione = "Comando Elaborato correttamente"
                tipoerr = 0
            Case 1
                Descrizione = "Campi del comando insufficienti"
                tipoerr = 2
            Case 2
                Descrizione = "Presente campo comando in eccesso o troppo lungo"
                tipoerr = 2
            Case 3
                Descrizione = "Campo del comando troppo corto"
                tipoerr = 2
            Case 4
                Descrizione = "Controllare i campi del comando"
                tipoerr = 2
            Case 5
                Descrizione = "Controllare i campi del comando"
                tipoerr = 2
            Case 6
                Descrizione = "Comando non supportato"
                tipoerr = 2
            Case 7
                Descrizione = "Il PLU non esiste"
                tipoerr = 2
            Case 8
                Descrizione = "Il reparto non esiste"
                tipoerr = 2
            Case 9
                Descrizione = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                tipoerr = 2
            Case 10
                Descrizione = "Numero operatore inesistente"
                tipoerr = 2
            Case 11
                Descrizione = "Password operatore errata"
                tipoerr = 2
            Case 12
                Descrizione = "Pagamento inesistente"
                tipoerr = 2
            Case 13
                Descrizione = "Il record fiscale richiesto non esiste"
                tipoerr = 2
            Case 14
                Descrizione = "Il tipo di record fiscale richiesto non esiste"
                tipoerr = 2
            Case 15
                Descrizione = "Tipo di stampa errata"
                tipoerr = 2
            Case 16
                Descrizione = "Giornata aperta, effettuare azzeramento Z1"
                tipoerr = 2
            Case 17
                Descrizione = "Rimuovere prima i jumper"
                tipoerr = 2
            Case 18
                Descrizione = "Data-Ora errata"
                tipoerr = 2
            Case 19
                Descrizione = "CAN NOT PERFORM SALES"
                tipoerr = 2
            Case 20
                Descrizione = "Documento fiscale aperto, chiudere documento."
                tipoerr = 2
            Case 21
                Descrizione = "Pagamento non valido"
                tipoerr = 2
            Case 22
                Descrizione = "Entrate - Prelievi in corso"
                tipoerr = 2
            Case 23
                Descrizione = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                tipoerr = 2
            Case 24
                Descrizione = "Errore prezzo"
                tipoerr = 2
            Case 25
                Descrizione = "Protocollo ONLINE attivo"
                tipoerr = 2
            ' InviaComando resends on this code, so it arrives here only when the busy reply
            ' outlasted all retries.
            Case 26
                Descrizione = "Stampante Busy, reinviare il comando"
                tipoerr = 1
            Case 27
                Descrizione = "Operazione di vendita non valida"
                tipoerr = 9
            Case 28
                Descrizione = "Sconto - Aumento non valido"
                tipoerr = 2
            Case 29
                Descrizione = "Raggiunto limite massimo Programmazione Intestazioni documento"
                tipoerr = 9
            Case 30
                Descrizione = "Un report utente risulta aperto"
                tipoerr = 2
            Case 31
                Descrizione = "Un report utente risulta aperto"
                tipoerr = 2
            Case 32
                Descrizione = "La memoria fiscale non ha transazioni"
                tipoerr = 2
            Case 33
                Descrizione = "Numero Sconto-Aumento non valido"
                tipoerr = 2
            Case 34
                Descrizione = "Raggiunto limite massimo PLU registrabili"
                tipoerr = 2
            Case 35
                Descrizione = "Errore nell'invio dei dati BMP"
                tipoerr = 2
            Case 36
                Descrizione = "Il numero di indice del BMP non esiste"
                tipoerr = 2
            Case 37
                Descrizione = "Numero categoria inesistente"
                tipoerr = 2
            Case 38
                Descrizione = "Indice ID della stampante errato"
                tipoerr = 2
            Case 39
                Descrizione = "Tipo di stampa errato"
                tipoerr = 2
            Case 40
                Descrizione = "Indice ID unita errato"
                tipoerr = 2
            Case 41
                Descrizione = "Impossibile effettuare ulteriori vendite"
                tipoerr = 2
            Case 42
                Descrizione = "Errore tastiera - Tastiera scollegata"
                tipoerr = 9
            Case 43
                Descrizione = "Problema batteria tampone"
                tipoerr = 9
            Case 44
                Descrizione = "Carta finita"
                tipoerr = 4
            Case 45
                Descrizione = "Errore taglierina"
                tipoerr = 9
            Case 46
                Descrizione = "Stampante scollegata"
                tipoerr = 9
            Case 47
                Descrizione = "Stampante surriscaldata"
                tipoerr = 9
            Case 48
                Descrizione = "Memoria fiscale scollegata"
                tipoerr = 9
            Case 49
                Descrizione = "Fatal error"
                tipoerr = 9
            Case 50
                Descrizione = "Jumper ancora inseriti. Rimuovere jumper"
                tipoerr = 9
            Case 51
                Descrizione = "Sportello rotolo carta aperto"
                tipoerr = 4
            Case 52
                Descrizione = "Raggiunto limite massimo aliquote IVA programmabili"
                tipoerr = 9
            Case 53
                Descrizione = "Nessun altra linea"
                tipoerr = 2
            Case 54
                Descrizione = "RT nel menu - premere CL su tastiera"
                tipoerr = 4
            Case 55
                Descrizione = "Nessun Ticket di sconto"
                tipoerr = 2
            Case 56
                Descrizione = "Non supportato"
                tipoerr = 2
            Case 57
                Descrizione = "Accesso non consentito per attuale operatore"
                tipoerr = 2
            Case 58
                Descrizione = "Baud Rate errato"
                tipoerr = 2
            Case 59
                Descrizione = "PLU non attivo"
                tipoerr = 2
            Case 60
                Descrizione = "Memoria Fiscale esaurita"
                tipoerr = 9
            Case 61
                Descrizione = "Valore troppo grande"
                tipoerr = 2
            Case 62
                Descrizione = "Parametro di somma o eliminazione non valido"
                tipoerr = 2
            Case 63
                Descrizione = "Dipartimento non attivo"
                tipoerr = 2
            Case 64
                Descrizione = "Impossibile aprire il cassetto"
                tipoerr = 2
            Case 65
                Descrizione = "Nessuna ricevuta aperta"
                tipoerr = 2
            Case 66
                Descrizione = "Errore nei report SD"
                tipoerr = 2
            Case 67
                Descrizione = "Limite di sconto o markup superato."
                tipoerr = 2
            Case 68
                Descrizione = "Zero sconto o markup"
                tipoerr = 2
            Case 69
                Descrizione = "Descrizione vuota"
                tipoerr = 2
            Case 70
                Descrizione = "Codice chiave errato"
                tipoerr = 2
            Case 71
                Descrizione = "Errore in indice del Cliente"
                tipoerr = 2
            Case 72
                Descrizione = "Codice Cliente errato"
                tipoerr = 2
            Case 73
                Descrizione = "Bonus fuori limite"
                tipoerr = 2
            Case 74
                Descrizione = "Indice di link promozione errata"
                tipoerr = 2
            Case 75
                Descrizione = "PAROLA NON AMMESSA (TOTALE)"
                tipoerr = 2
            Case 76
                Descrizione = "Errore nei dati del codice a barre"
                tipoerr = 2
            Case 77
                Descrizione = "Modifica non consentita per il tipo di pagamento"
                tipoerr = 2
            Case 78
                Descrizione = "Inserire importo del pagamento"
                tipoerr = 2
            Case 79
                Descrizione = "Stesse righe di intestazione"
                tipoerr = 2
            Case 80
                Descrizione = "Nel messaggio di errore"
                tipoerr = 4
            Case 81
                Descrizione = "Dati SD non trovati"
                tipoerr = 2
            Case 82
                Descrizione = "Non ci sono altri dati da leggere da SD"
                tipoerr = 2
            Case 83
                Descrizione = "Impostare il limite per leggere i dati SD"
                tipoerr = 2
            Case 84
                Descrizione = "Totale scontrino negativo"
                tipoerr = 2
            Case 85
                Descrizione = "Importo di vendita della ricevuta superato"
                tipoerr = 2
            Case 86
                Descrizione = "Importo delle vendite giornaliere superato"
                tipoerr = 2
            Case 87
                Descrizione = "SD piena"
                tipoerr = 9
            Case 88
                Descrizione = "SD vecchia"
                tipoerr = 9
            Case 89
                Descrizione = "Fuori limite SD"
                tipoerr = 9
            Case 90
                Descrizione = "Problema su Comm. fiscale"
                tipoerr = 9
            Case 91
                Descrizione = "Al momento impossibile inviare e-mail"
                tipoerr = 4
            Case 92
                Descrizione = "Un report EJ gia in esecuzione"
                tipoerr = 4
            Case 93
                Descrizione = "Un report di Memoria Fiscale gia in esecuzione"
                tipoerr = 4
            Case 94
                Descrizione = "Scontrino gia aperto da tastiera"
                tipoerr = 4
            Case 95
                Descrizione = "In trasferimento Electronic Journal"
                tipoerr = 4
            Case 96
                Descrizione = "Non è possibile trasferire pagamento"
                tipoerr = 3
            Case 97
                Descrizione = "Display Disconnesso"
                tipoerr = 4
            Case 98
                Descrizione = "Disconnessione DGFE"
                tipoerr = 4
            Case 99
                Descrizione = "Errore Batteria"
                tipoerr = 4
            Case 100
                Descrizione = "Totale documento a zero"
                tipoerr = 4
            Case 101
                Descrizione = "In esecuzione comando FTP"
                tipoerr = 4
            Case 102
                Descrizione = "Tipo di pagamento del credito"
                tipoerr = 2
            Case 103
                ' From 103 to 120 the text depends on the model name. One table applies when
                ' Modello contains "HYDRA", another when it contains "AURA" (113–120 only), and a
                ' third otherwise. Codes 121 and above do not depend on the model.
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Errore Numero di Indice del Bonus"
                    tipoerr = 2
                Else
                    Descrizione = "Numero di Fattura non valido"
                    tipoerr = 2
                End If
            Case 104
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Nessun altro Cliente"
                    tipoerr = 2
                Else
                    Descrizione = "Numero massimo Fattura"
                    tipoerr = 2
                End If
            Case 105
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Cliente in black list"
                    tipoerr = 2
                Else
                    Descrizione = "Testo Fattura errato"
                    tipoerr = 2
                End If
            Case 106
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Selezionare prima il Cliente"
                    tipoerr = 2
                Else
                    Descrizione = "Ethernet disattivo"
                    tipoerr = 2
                End If
            Case 107
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Credito non consentito per il Cliente selezionato"
                    tipoerr = 2
                Else
                    Descrizione = "ECR in modalita trasferimento"
                    tipoerr = 2
                End If
            Case 108
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Limite di credito del cliente superato"
                    tipoerr = 2
                Else
                    Descrizione = "Impossibile aprire Annullamento"
                    tipoerr = 2
                End If
            Case 109
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Numero di Fattura non valido"
                    tipoerr = 2
                Else
                    Descrizione = "Impossibile aprire Reso Merce"
                    tipoerr = 2
                End If
            Case 110
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Numero massimo Fattura"
                    tipoerr = 2
                Else
                    Descrizione = "ECR disattivato"
                    tipoerr = 2
                End If
            Case 111
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "In batch procedura aggiornamento cliente"
                    tipoerr = 2
                Else
                    Descrizione = "CERTIFICATO DISPOSITIVO scaduto"
                    tipoerr = 9
                End If
            Case 112
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Massimo totale giornaliero"
                    tipoerr = 2
                Else
                    Descrizione = "Risposta stato RT PERIODO INATTIVO"
                    tipoerr = 4
                End If
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Testo Fattura errato"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Serial Number errato"
                        tipoerr = 4
                    Else
                        Descrizione = "Codice errato per abilitare la funzionalita RT"
                        tipoerr = 4
                    End If
                End If
            Case 114
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Ethernet disattivo"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                        tipoerr = 2
                    Else
                        Descrizione = "Serial Number errato"
                        tipoerr = 4
                    End If
                End If
            Case 115
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "ECR in modalita trasferimento"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                        tipoerr = 2
                    Else
                        Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                        tipoerr = 2
                    End If
                End If
            Case 116
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Impossibile aprire Annullamento"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Il totale Reso Merce supera il max consentito"
                        tipoerr = 2
                    Else
                        Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                        tipoerr = 2
                    End If
                End If
            Case 117
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Impossibile aprire Reso Merce"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Reso Merce o Annullo importo errato"
                        tipoerr = 2
                    Else
                        Descrizione = "Il totale Reso Merce supera il max consentito"
                        tipoerr = 2
                    End If
                End If
            Case 118
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "ECR disattivato"
                    tipoerr = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        tipoerr = 2
                    Else
                        Descrizione = "Reso Merce o Annullo importo errato"
                        tipoerr = 2
                    End If
                End If
            Case 119
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "CERTIFICATO DISPOSITIVO scaduto"
                    tipoerr = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        tipoerr = 2
                    Else
                        Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        tipoerr = 2
                    End If
                End If
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Risposta stato RT PERIODO INATTIVO"
                    tipoerr = 4
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Codice non riconosciuto"
                        tipoerr = 2
                    Else
                        Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        tipoerr = 2
                    End If
                End If
            ' Codes 121 to 128 carry the same texts as the third table's 113 to 120, shifted by
            ' eight.
            Case 121
                Descrizione = "Codice errato per abilitare la funzionalita RT"
                tipoerr = 4
            Case 122
                Descrizione = "Serial Number errato"
                tipoerr = 4
            Case 123
                Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                tipoerr = 2
            Case 124
                Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                tipoerr = 2
            Case 125
                Descrizione = "Il totale Reso Merce supera il max consentito"
                tipoerr = 2
            Case 126
                Descrizione = "Reso Merce o Annullo importo errato"
                tipoerr = 2
            Case 127
                Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                tipoerr = 2
            Case 128
                Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                tipoerr = 2

            ' Codes 150 to 167 carry the texts of the model-specific table tested first for 103 to
            ' 120, shifted by 47. Codes 168 to 175 repeat 121 to 128.
            Case 150
                Descrizione = "Errore Numero di Indice del Bonus"
                tipoerr = 2
            Case 151
                Descrizione = "Nessun altro Cliente"
                tipoerr = 2
            Case 152
                Descrizione = "Cliente in black list"
                tipoerr = 2
            Case 153
                Descrizione = "Selezionare prima il Cliente"
                tipoerr = 2
            Case 154
                Descrizione = "Credito non consentito per il Cliente selezionato"
                tipoerr = 2
            Case 155
                Descrizione = "Limite di credito del cliente superato"
                tipoerr = 2
            Case 156
                Descrizione = "Numero di Fattura non valido"
                tipoerr = 2
            Case 157
                Descrizione = "Numero massimo Fattura"
                tipoerr = 2
            Case 158
                Descrizione = "In batch procedura aggiornamento cliente"
                tipoerr = 2
            Case 159
                Descrizione = "Massimo totale giornaliero"
                tipoerr = 2
            Case 160
                Descrizione = "Testo Fattura errato"
                tipoerr = 2
            Case 161
                Descrizione = "Ethernet disattivo"
                tipoerr = 2
            Case 162
                Descrizione = "ECR in modalita trasferimento"
                tipoerr = 2
            Case 163
                Descrizione = "Impossibile aprire Annullamento"
                tipoerr = 2
            Case 164
                Descrizione = "Impossibile aprire Reso Merce"
                tipoerr = 2
            Case 165
                Descrizione = "ECR disattivato"
                tipoerr = 9
            Case 166
                Descrizione = "CERTIFICATO DISPOSITIVO scaduto"
                tipoerr = 9
            Case 167
                Descrizione = "Risposta stato RT PERIODO INATTIVO"
                tipoerr = 4
            Case 168
                Descrizione = "Codice errato per abilitare la funzionalita RT"
                tipoerr = 4
            Case 169
                Descrizione = "Serial Number errato"
                tipoerr = 4
            Case 170
                Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                tipoerr = 2
            Case 171
                Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                tipoerr = 2
            Case 172
                Descrizione = "Il totale Reso Merce supera il max consentito"
                tipoerr = 2
            Case 173
                Descrizione = "Reso Merce o Annullo importo errato"
                tipoerr = 2
            Case 174
                Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                tipoerr = 2
            Case 175
                Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                tipoerr = 2
            Case 176
                Descrizione = "Indice POS inesistente"
                tipoerr = 2

            ' Any code not listed, including 129 to 149 and everything above 176, gets this text.
            Case Else
                Descrizione = "Codice non riconosciuto"
                tipoerr = 2
        End Select
        ' MsgCodice holds the decimal value, not the hex text that was received.
        MsgCodice = Codice.ToString.Trim
        ' The two fields are overwritten on each call, so they describe only the last failed
        ' command.
        MsgDescrizione = Descrizione
    End Sub

End Class
