Public Class AggiornamentoFW

    'Collegamento proprio: Tecnico ha chiuso il suo prima di aprire questa finestra
    Private RXUdpClient As System.Net.Sockets.UdpClient
    Private RemoteIpEndPoint As New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)
    Private client1 As System.Net.Sockets.TcpClient
    Private netstream As System.Net.Sockets.NetworkStream
    Private TCPIPattivo As Boolean
    Private ComandoSF20 As String
    Private CKbyte As String
    Private RitornaCom As String

    ''' <summary>
    ''' Version read with v/ in this window; empty until a read succeeds.
    ''' </summary>
    Private NuovaVersioneFW As String = ""

    ''' <summary>
    ''' Tecnico offers the update only on UDP, TCP and TCP DCR links (CommType 2, 3, 4) and only
    ''' after Modello, Matricola and the version were read at startup.
    ''' </summary>
    Private Sub AggiornamentoFW_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "telreRio versione " & AppVersion & " - Aggiornamento Firmware"
        NuovaVersioneFW = ""
        Label1.Text = "Modello: " & Modello
        Label2.Text = "Matricola: " & Matricola
        Label3.Text = "Versione FW: " & VersioneFW
        If CommType = 2 Then
            ApriUDP()
        Else
            ApriTCPIP()
        End If
    End Sub

    ''' <summary>
    ''' The update itself runs on the printer, from its own web page: the browser is started on IPprint
    ''' as Main's AvviaWEB does.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim errore As Boolean = False

        Try
            Process.Start("chrome.exe", IPprint)
        Catch ex As Exception
            errore = True
        End Try
        If errore = True Then
            errore = False
            Try
                Process.Start("iexplore.exe", IPprint)
            Catch ex As Exception
                errore = True
            End Try
        End If
        If errore = True Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Impossibile raggiungere il servizio WEB della stampante RT!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Reads the firmware version again with v/: field 0 of the reply data, as at startup.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Me.Cursor = Cursors.WaitCursor
        Dim ris As Boolean = InviaUno("v/")
        Me.Cursor = Cursors.Default

        If ris = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta della versione Firmware alla stampante non riuscita! Attendere la fine dell'aggiornamento e riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If
        If RitornaCom.Substring(0, 2) <> "00" Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta della versione Firmware alla stampante non riuscita! Codice: " & RitornaCom.Substring(0, 2), MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        NuovaVersioneFW = RitornaCom.Substring(9).Split("/")(0).Trim
        Label3.Text = "Versione FW: " & NuovaVersioneFW
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' The link is released before WaitAggiornamentoFW is cleared, because Tecnico reopens its own
    ''' as soon as its wait loop ends.
    ''' </summary>
    Private Sub AggiornamentoFW_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If CommType = 2 Then
                RXUdpClient.Close()
            Else
                netstream.Close()
                client1.Close()
            End If
        Catch ex As Exception
        End Try
        If NuovaVersioneFW.Length > 0 And NuovaVersioneFW <> VersioneFW Then
            VersioneFW = NuovaVersioneFW
            ModiAggiornamentoFW = True
        End If
        WaitAggiornamentoFW = False
        Tecnico.Show()
    End Sub

    Private Sub ApriUDP()
        Try
            RXUdpClient = New System.Net.Sockets.UdpClient(PortaUDP)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ApriTCPIP()
        TCPIPattivo = False
        Try
            client1 = New System.Net.Sockets.TcpClient(IPprint, PortaUDP)
            System.Threading.Thread.Sleep(300)
            If client1.Connected = True Then
                netstream = client1.GetStream()
                TCPIPattivo = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends one command and leaves the reply, without framing, in RitornaCom. UDP: ENQ, ACK awaited,
    ''' framed command, reply, ACK (as InviaUnoUDP). TCP: the raw command and the first read as the
    ''' whole reply (InviaUnoTCP). TCP DCR: the framed command and the reply up to ETX
    ''' (InviaUnoTCP_DCR). False when no reply of at least 8 characters arrives within
    ''' TimeoutRisposta; a failed TCP link is closed so that the next call opens it again (the
    ''' printer restarts during an update).
    ''' </summary>
    Private Function InviaUno(ByVal cCom As String) As Boolean
        Dim comando As String = PrimoCarattere & cCom
        RitornaCom = ""
        If CommType <> 3 Then
            CompletaSF20(comando)
            comando = ComandoSF20
        End If
        Try
            If CommType = 2 Then
                RXUdpClient.Connect(IPprint, PortaUDP)
                If InviaCAN = 1 Then InviaTesto(ChrW(24))
                InviaTesto(ChrW(5))
                If RiceviRisposta(True) = ChrW(6) Then
                    InviaTesto(comando)
                    RitornaCom = RiceviRisposta(False)
                    If RitornaCom.Length > 0 Then InviaTesto(ChrW(6))
                End If
            Else
                If TCPIPattivo = False Then ApriTCPIP()
                If TCPIPattivo = True Then
                    InviaTesto(comando)
                    RitornaCom = RiceviRisposta(False)
                End If
            End If
        Catch ex As Exception
            RitornaCom = ""
        End Try
        If RitornaCom.Length < 8 Then
            If CommType <> 2 Then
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
        Dim b() As Byte = System.Text.Encoding.Default.GetBytes(Testo)
        If CommType = 2 Then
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
            If CommType = 2 Then
                If RXUdpClient.Available > 0 Then Buffer = Buffer & System.Text.Encoding.Default.GetString(RXUdpClient.Receive(RemoteIpEndPoint))
            ElseIf netstream.DataAvailable Then
                n = netstream.Read(dati, 0, dati.Length)
                If n = 0 Then Exit Do
                Buffer = Buffer & System.Text.Encoding.Default.GetString(dati, 0, n)
            End If
            If Buffer.Length > 0 Then
                If SoloACK Or CommType = 3 Then Return Buffer
                If Buffer = ChrW(21) Then Exit Do
                If Buffer.Contains(ChrW(3)) Then
                    Buffer = Buffer.Substring(Buffer.IndexOf(ChrW(2)) + 1)
                    If Buffer.Length < 3 Then Return ""
                    Return Buffer.Substring(0, Buffer.Length - 3)
                End If
            End If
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
        For k = 0 To cCom.Length - 1
            ndx = ndx + Asc(cCom.Substring(k, 1))
            ndx = ndx Mod 256
        Next
        ndx = ndx Mod 100
        CKbyte = ndx.ToString.Trim.PadLeft(2, "0")
        ComandoSF20 = ComandoSF20 & CKbyte & ChrW(3)
    End Sub

End Class
