' Sets up and tears down the technician panel form, a partial WinForms class that shares its
' communication and display state with Module1. On load it stops the timers, lays out the panel
' for the firmware model, fills the protocol control characters and resets the session state, and
' starts Timer1 only once all of that is ready. On closing it shuts whichever channel
' Module1.CommType selects, updates the Module1 flags and brings the main form back. SetPanel1
' fills the header labels from values saved in Module1.
Imports System.Drawing.Printing
Imports System.Globalization.NumberFormatInfo
Imports System.Net.Sockets
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Security.Cryptography
Imports System.IO.BinaryReader

Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Panel307 As System.Windows.Forms.Panel
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents CheckBox15 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents PictureBox14 As System.Windows.Forms.PictureBox
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents PictureBox15 As System.Windows.Forms.PictureBox
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Panel308 As System.Windows.Forms.Panel
    Friend WithEvents Button24 As System.Windows.Forms.Button
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents Button415 As System.Windows.Forms.Button
    Friend WithEvents Button416 As System.Windows.Forms.Button
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Button25 As System.Windows.Forms.Button
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox

    Private Sub Tecnico_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' CommType 1 means the serial port, which is closed only if it is open. CommType 2
            ' means the UDP receiver. Any other value, including 0 or an unexpected number, is
            ' treated as TCP, and the network stream is closed before its client.
            If Module1.CommType = 1 Then
                If SerialPort1.IsOpen Then
                    SerialPort1.Close()
                End If
            ElseIf Module1.CommType = 2 Then
                RXUdpClient.Close()
            Else
                netstream.Close()
                client1.Close()
            End If
        Catch ex As Exception
        End Try

        ' These flags are set after the Try block, so they change even when closing a channel
        ' threw and the exception was discarded.
        Module1.WaitTecnico = False
        Module1.RestartComunicazione = True

        ' Main is shown again at the end, so closing this panel always leads back to the main
        ' form.
        Main.Show()

    End Sub

    Private Sub Tecnico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' linit stays True for the whole of Load and is cleared only after Timer1 starts, so it
        ' marks the initialization window.
        linit = True

        ' All three timers are disabled before any state is reset, so no tick can run against
        ' half-initialized values.
        Timer1.Enabled = False
        Timer1.Interval = 300

        Timer2.Enabled = False
        Timer2.Interval = 1000

        Timer3.Interval = 50
        Timer3.Enabled = False

        Me.Text = "telreRio versione " & Module1.AppVersion & " - Pannello del Tecnico"

        Panel28.Visible = False
        SetPanel1()

        TastoSeloTec = 0
        SettaColoreTastiTec()
        ChiudiPannelliTec()

        GroupBox11.Visible = True
        GroupBox11.Enabled = True
        GroupBox1.Left = 9
        GroupBox11.Left = 502
        ' With the newer firmware model, GroupBox11 is hidden and disabled and GroupBox1 moves
        ' from left 9 to left 146. Otherwise GroupBox1 stays at 9 and GroupBox11 sits at 502.
        If Module1.ModelloNewFW = True Then
            GroupBox11.Visible = False
            GroupBox11.Enabled = False
            DisabilitaTastiDisplay()
            TastiDisplayOFF()
            GroupBox11.Left = 150
            GroupBox1.Left = 146
        End If
        GroupBox11.Visible = Not Module1.ModelloNewFW

        ' These are the standard ASCII control codes ACK (6), NAK (21), ENQ (5) and CAN (24). Each
        ' is stored both as a character and as a one-byte array for byte-based sends.
        cACK = (Chr(6))
        cNAK = (Chr(21))
        cENQ = (Chr(5))
        cCAN = (Chr(24))
        bACK(0) = CByte(6)
        bNAK(0) = CByte(21)
        bENQ(0) = CByte(5)
        bCAN(0) = CByte(24)
        ' These status codes are kept as two-character text, not as bytes.
        cPaperEnd = ("2C")
        cSpoOpen = ("33")
        cDispNok = ("61")
        cTilde = Chr(126)

        COMattiva = False
        ServizioTCPattivo = False
        ServizioUDPattivo = False

        ' Resets the per-session command, electronic-journal and key-lock state, so a reopened
        ' panel does not carry values over from an earlier session.
        ComandoSF20 = ""
        RitornaCom = ""
        AspettoACKNAK = False
        EJletto = False
        EJrestogiorni = 0
        EJfreespace = 0
        EJnumero = ""
        EJDataScadenza = ""
        LockKey = False
        VediSoloScontrini = False

        FTPpresente = True

        ' T2step is set to 1 before InitDisplay and before Timer1 is enabled.
        T2step = 1
        InitDisplay()

        Button416.Enabled = False

        ' Timer1 is started last, after every field above has been reset.
        Timer1.Enabled = True
        linit = False
    End Sub

    Private Sub SetPanel1()
        Label1.Text = Module1.SalvaLabel1
        Label2.Text = Module1.SalvaLabel2
        Label327.Text = Module1.SalvaLabel327
        ' Label223 is cleared first, so an empty VersioneFW leaves the label blank instead of
        ' showing stale text. VersioneFW must not be Nothing, because its Length is read.
        Label223.Text = ""
        If Module1.VersioneFW.Length > 0 Then
            Label223.Text = "Versione FW: " & Module1.VersioneFW
        End If
    End Sub

End Class
