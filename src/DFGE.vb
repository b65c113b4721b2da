' Queries a fiscal printer once, shortly after the form loads, for its last daily fiscal closing
' and the number of the DFGE in use, and shows both in Label4. The printer is reached over serial,
' UDP or TCP, as chosen by the shared CommType. Load prepares the controls, control characters and
' shared state, then starts Timer1. The single tick sends "i/" and then ",/7/" and parses each
' slash-separated reply from RispostaSingleCMD. Closing releases the channel for CommType, clears
' WaitDFGE, sets RestartComunicazione and shows Main again.
Imports System.IO.Ports
Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label223 As System.Windows.Forms.Label
    Friend WithEvents PictureBox30 As System.Windows.Forms.PictureBox
    Friend WithEvents Label327 As System.Windows.Forms.Label
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents NumericUpDown4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button77 As System.Windows.Forms.Button
    Friend WithEvents ListBox5 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox4 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Panel23 As System.Windows.Forms.Panel
    Friend WithEvents Label222 As System.Windows.Forms.Label
    Friend WithEvents PictureBox47 As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Button3 As System.Windows.Forms.Button

    ''' <summary>
    ''' Only the channel CommType points at is closed: 1 closes the serial port if it is open, 2 the
    ''' UDP client, and any other value the TCP stream and client. Exceptions are swallowed, so the
    ''' flags below are reset and Main reappears even when no channel was ever opened.
    ''' </summary>
    Private Sub DFGE_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try

            If CommType = 1 Then

                If SerialPort1.IsOpen = True Then
                    SerialPort1.Close()
                End If

            ElseIf CommType = 2 Then

                RXUdpClient.Close()

            Else

                netstream.Close()
                client1.Close()

            End If

        Catch ex As Exception

        End Try

        WaitDFGE = False
        RestartComunicazione = True
        Main.Show()

    End Sub

    Private Sub DFGE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' linit stays True for the whole setup and is cleared only at the last line of Load.
        linit = True

        Timer1.Enabled = False
        Timer1.Interval = 300

        Panel23.Visible = False

        Me.Text = "telreRio versione " & AppVersion & " - Lettura DFGE"

        SetPanel1()

        Label4.Text = "Ultima Chiusura Fiscale numero "

        DateTimePicker1.Value = Date.Now
        DateTimePicker2.Value = Date.Now

        RadioButton1.Checked = True
        RadioButton2.Checked = False
        RadioButton3.Checked = False

        DateTimePicker1.Enabled = False
        DateTimePicker2.Enabled = False
        Label3.Enabled = False

        NumericUpDown4.Enabled = True

        ListBox1.Items.Clear()
        ListBox2.Items.Clear()

        ' CheckFWmat can force TipoDFGE to 0, so it must run before the test below; ListBox2 is
        ' usable only when TipoDFGE is 2.
        CheckFWmat()

        If TipoDFGE = 2 Then
            ListBox2.Enabled = True
            ListBox2.BackColor = Color.White
        Else
            ListBox2.Enabled = False
            ListBox2.BackColor = Color.LightGray
        End If

        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("Chiusura Giornaliera")
        ComboBox1.Items.Add("Documento Fiscale")

        ' With ModelloNewFW True only the first two entries exist, so ComboBox1 indexes 2 to 4 are
        ' present only for older firmware.
        If ModelloNewFW = False Then
            ComboBox1.Items.Add("Fattura")
            ComboBox1.Items.Add("N.C. - Reso Merce")
            ComboBox1.Items.Add("Annullo")
        End If

        ComboBox1.SelectedIndex = -1

        TextBox1.Text = ""
        TextBox2.Text = ""

        COMattiva = False

        cPaperEnd = "2C"
        cSpoOpen = "33"
        cDispNok = "61"
        ' These are the standard ASCII control characters ACK, NAK, ENQ and CAN.
        cACK = Chr(6)
        cNAK = Chr(21)
        cENQ = Chr(5)
        cCAN = Chr(24)

        ' Both counters are reset to 0, which is also the value they keep when the printer does
        ' not answer.
        ChiusuraMax = 0
        DFGEinUso = 0

        TCPIPattivo = False

        RadioButton1.TabIndex = 0
        NumericUpDown4.TabIndex = 1
        RadioButton2.TabIndex = 2
        DateTimePicker1.TabIndex = 3
        DateTimePicker2.TabIndex = 4
        RadioButton3.TabIndex = 5
        Button77.TabIndex = 6
        ComboBox1.TabIndex = 7
        TextBox1.TabIndex = 8
        TextBox2.TabIndex = 9
        Button1.TabIndex = 10

        ' The timer is started only after all setup is done, so the printer query begins 300 ms
        ' later on the UI thread.
        Timer1.Enabled = True

        linit = False

    End Sub

    ''' <summary>
    ''' Acts only when ModelloNewFW is False: a VersioneFW containing "F069.24" or "F069.25" sets
    ''' TipoDFGE to 0, and any other version leaves TipoDFGE unchanged.
    ''' </summary>
    Private Sub CheckFWmat()

        Dim cVerFwTmp As String

        If ModelloNewFW = False Then

            cVerFwTmp = VersioneFW

            If cVerFwTmp.Contains("F069.24") = True Or cVerFwTmp.Contains("F069.25") = True Then
                TipoDFGE = 0
            End If

        End If

    End Sub

    Private Sub SetPanel1()

        Label1.Text = SalvaLabel1
        Label2.Text = SalvaLabel2

        Label327.Text = SalvaLabel327

        Label223.Text = ""

        ' The version label stays blank when VersioneFW is empty.
        If VersioneFW.Length > 0 Then
            Label223.Text = "Versione FW: " & VersioneFW
        End If

    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click

        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If

        Close()

    End Sub

    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click

        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If

        ' Hiding instead of closing keeps FormClosing from running, so the open channel and the
        ' WaitDFGE flag are left as they are.
        DocuSele = 7
        SeleDocumento = 1

        Documentazione.Show()

        Me.Hide()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim Risposta As Boolean
        Dim RispostaCMD As String
        Dim [cStr] As String
        Dim nFnd As Integer
        Dim cnt As Integer
        Dim DataChiusura As String
        Dim OraChiusura As String
        Dim DFGEinUsoL As String

        ' The timer is disabled first, so the two requests below run once per enable and not every
        ' 300 ms.
        Timer1.Enabled = False

        '---------------------------------------------------
        '             GET Ultima Chiusura
        '---------------------------------------------------

        Risposta = False
        RispostaCMD = ""
        nFnd = 0

        Cursor = Cursors.WaitCursor

        Label222.Text = "Avvio richiesta Ultima Chiusura Fiscale..."
        My.Application.DoEvents()

        Panel23.Visible = True

        ' CommType 3 and 4 both open TCP but send through different routines; any other value
        ' sends nothing and leaves Risposta False.
        If CommType = 1 Then

            ApriCOM()
            Risposta = InviaSingleRS232("i/")

        ElseIf CommType = 2 Then

            ApriUDP()
            Risposta = InviaSingleUDP("i/")

        ElseIf CommType = 3 Then

            ApriTCPIP()
            Risposta = InviaSingleTCP("i/")

        ElseIf CommType = 4 Then

            ApriTCPIP()
            Risposta = InviaSingleTCP_DCR("i/")

        End If

        ' A failed send only zeroes the selector; execution still goes on to the DFGE request.
        If Risposta = False Then

            NumericUpDown4.Value = 0

        Else

            RispostaCMD = RispostaSingleCMD
            ' A reply shorter than 10 characters ends the whole tick, so the DFGE request is
            ' skipped as well.
            If RispostaCMD.Length < 10 Then
                NumericUpDown4.Value = 0
                ChiusuraMax = 0
                Label222.Text = ""
                Panel23.Visible = False
                Cursor = Cursors.Default
                Exit Sub
            End If

            ' The first 9 characters are dropped; the rest holds date, time and closing number,
            ' each ended by "/".
            RispostaCMD = RispostaCMD.Substring(9)
            DataChiusura = ""
            OraChiusura = ""
            [cStr] = ""
            cnt = 0

            ' The loop runs exactly three passes (cnt 0, 1 and 2). Each pass takes the text before
            ' the next "/" as one field and then cuts it and the slash away. If no slash is found,
            ' that field stays empty. Example: "010224/1530/ 125/" gives "01/02/2024", "15:30:00"
            ' and "125".
            Do

                ' InStr is 1-based, so nFnd - 1 is the field length and Substring(nFnd) starts
                ' just after the slash.
                nFnd = InStr(1, RispostaCMD, "/", CompareMethod.Text)
                If nFnd > 0 Then

                    If cnt = 0 Then
                        DataChiusura = RispostaCMD.Substring(0, nFnd - 1)
                        DataChiusura = DataChiusura.Trim()
                        ' The date field must have at least 6 characters: two, two, then a
                        ' two-digit year prefixed with "20".
                        DataChiusura = DataChiusura.Substring(0, 2) & "/" & DataChiusura.Substring(2, 2) & "/20" & DataChiusura.Substring(4, 2)

                    ElseIf cnt = 1 Then

                        OraChiusura = RispostaCMD.Substring(0, nFnd - 1)
                        OraChiusura = OraChiusura.Trim()

                        ' A 4-digit time gets "00" seconds so the 6-character split below works.
                        If OraChiusura.Length = 4 Then
                            OraChiusura = OraChiusura & "00"
                        End If

                        OraChiusura = OraChiusura.Substring(0, 2) & ":" & OraChiusura.Substring(2, 2) & ":" & OraChiusura.Substring(4, 2)

                    ElseIf cnt = 2 Then
                        [cStr] = RispostaCMD.Substring(0, nFnd - 1)
                        [cStr] = [cStr].Trim()

                    End If

                    RispostaCMD = RispostaCMD.Substring(nFnd)

                End If

                cnt += 1
            Loop Until cnt > 2

            ' Without a closing number the tick stops here, and the DFGE request is skipped.
            If [cStr].Length = 0 Then
                NumericUpDown4.Value = 0
                ChiusuraMax = 0
                Label222.Text = ""
                Panel23.Visible = False
                Cursor = Cursors.Default
                Exit Sub
            End If

            ChiusuraMax = Convert.ToInt32([cStr])

            Label4.Text = "Ultima Chiusura Fiscale numero " & [cStr] & " del " & DataChiusura & " ore " & OraChiusura

            ' The last closing number becomes both ChiusuraMax and the preselected value of
            ' NumericUpDown4.
            NumericUpDown4.Value = ChiusuraMax

        End If

        '---------------------------------------------------
        '                   DFGE IN USO
        '---------------------------------------------------

        Label222.Text = "Avvio richiesta DFGE in uso..."
        My.Application.DoEvents()

        ' Only the serial channel is reopened here; UDP and TCP reuse the connection opened for
        ' the first request.
        If CommType = 1 Then

            ApriCOM()
            Risposta = InviaSingleRS232(",/7/")

        ElseIf CommType = 2 Then

            Risposta = InviaSingleUDP(",/7/")

        ElseIf CommType = 3 Then

            Risposta = InviaSingleTCP(",/7/")

        ElseIf CommType = 4 Then

            Risposta = InviaSingleTCP_DCR(",/7/")

        End If

        If Risposta = False Then

            DFGEinUso = 0

        Else

            RispostaCMD = RispostaSingleCMD

            If RispostaCMD.Length < 10 Then
                DFGEinUso = 0
                Label222.Text = ""
                Panel23.Visible = False
                Cursor = Cursors.Default
                Exit Sub
            End If

            ' Same 9-character header as the first reply; the DFGE number is the first field,
            ' ended by "/".
            RispostaCMD = RispostaCMD.Substring(9)

            DFGEinUsoL = ""
            DFGEinUso = 0

            ' Without a slash DFGEinUso stays 0 and Label4 is unchanged; " 3/…" gives 3 and
            ' appends " - DFGE numero 3".
            nFnd = InStr(1, RispostaCMD, "/")
            If nFnd > 0 Then

                DFGEinUsoL = RispostaCMD.Substring(0, nFnd - 1)
                DFGEinUsoL = DFGEinUsoL.Trim()
                DFGEinUso = Convert.ToInt32(DFGEinUsoL)

                Label4.Text = Label4.Text & " - DFGE numero " & DFGEinUso

            End If

        End If

        Label222.Text = ""
        Panel23.Visible = False
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Binds a UdpClient to the local port PortaUDP for receiving and empties RXbufferUDP. A
    ''' failure is ignored, leaving RXUdpClient and RXbufferUDP as they were.
    ''' </summary>
    Private Sub ApriUDP()

        Try
            RXUdpClient = New System.Net.Sockets.UdpClient(PortaUDP)
            RXbufferUDP = ""
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Connects to IPprint on PortaUDP, the same port number the UDP path uses. It waits 300 ms and
    ''' takes the stream only if the client reports connected. TCPIPattivo ends True only when no
    ''' exception occurred and the client is connected.
    ''' </summary>
    Private Sub ApriTCPIP()

        Dim ConErr As Boolean

        ConErr = False

        Try

            ' The TcpClient constructor connects synchronously and throws when the host cannot be
            ' reached; that exception is caught below and marks the error.
            client1 = New System.Net.Sockets.TcpClient(IPprint, PortaUDP)

            System.Threading.Thread.Sleep(300)

            If client1.Connected = False Then

                ConErr = True

            Else

                netstream = client1.GetStream()

            End If

        Catch ex As Exception

            ConErr = True

        End Try

        TCPIPattivo = False

        If ConErr = False Then
            TCPIPattivo = True
        End If

    End Sub

End Class
