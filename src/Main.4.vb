' Startup and UI-state code of the Main form. Main_Load first disables every timer and resets
' protocol characters, flags and controls. It then runs InitAll, CheckCURL, LoadParametri,
' LoadEstensioni and ImpostaParaStampante in that order, picks the window mode from ModoServer,
' and starts the timers last, while linit marks the init phase. Which technician buttons
' AttivaTasti enables depends on the TecnicoAttiva mask, with one character per button. The mute
' and balloon preferences persist only as marker files in AppPath, which are read at load and
' created or deleted by the picture-box toggles.
Imports System.IO
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.IO.IsolatedStorage
Imports telreRio.Costanti
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Security.Cryptography
Imports telreRio.CL_ENUM
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region " Variabili globali di Main "

    ' variabili relative ai protocolli 

#End Region

#Region " Variabili associate al Designer "

#End Region

#Region " Inizializzazioni form chiamante"

    ''' <summary>
    ''' Every timer is disabled before any flag is reset, so no tick handler can run against
    ''' half-initialized state. AppPath must be set before InitAll, LoadBloccaAudio and
    ''' LoadBloccaFumetto, because they build icon paths from it.
    ''' </summary>
    Private Sub Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        linit = True

        ' inizializzazioni flipper 
        Timer_Check.Enabled = False
        ' Timer_Check ticks every 1000 ms but is only enabled as the last step of this method.
        Timer_Check.Interval = 1000
        Timer1.Enabled = False
        ' Timer1 starts at 50 ms; PictureBox2_Click later reuses it with a 2000 ms interval and
        ' T1sel = 2.
        Timer1.Interval = 50
        Timer2.Enabled = False
        Timer3.Enabled = False
        Timer3.Interval = 10000

        Timer_FinePI.Enabled = False
        ' 40000 ms here matches the TimeWaitPI value set further down.
        Timer_FinePI.Interval = 40000

        ' finestra caricica non visibile
        Panel24.Visible = False
        Label223.Text = ""

        ' setta path nome programma e versione
        AppPath = My.Application.Info.DirectoryPath
        ' The version string is shown in the window title on the next line.
        AppVersion = "5.9.8"
        Me.Text = " telreRio versione " & AppVersion

        VersioneFW = ""
        DefProtoTimeout = 60000
        VersioneFWfiscale = ""
        TastoSelo = 0

        ' setta colore tasti
        SettaColoreTasti()

        ' setta tutti i pannelli chiusi
        ChiudiPannelliMain()

        ' inizializza variabili protocolli 
        cACK = Chr(6)
        ' These are the standard ASCII control codes ACK, NAK, ENQ and CAN, kept both as
        ' one-character strings and as the first byte of byte arrays that must already be
        ' allocated.
        cNAK = Chr(21)
        cENQ = Chr(5)
        cCAN = Chr(24)

        bACK(0) = 6
        bNAK(0) = 21
        bENQ(0) = 5
        bCAN(0) = 24

        ' ImpostaParaStampante assigns these same three codes again, so both places must be
        ' changed together.
        cPaperEnd = "2C"
        cSpoOpen = "33"
        cDispNok = "61"

        cTilde = "~"

        'inizializza label & tooltip, label led   
        InitAll()

        ' controlla estensione programma su CURL
        CheckCURL()

        ' Both flags start False on every launch.
        InvioComandoPeriodoI = False
        ChiudiPIinAvvio = False

        AnnulloSuErrore = False
        AnnulloRistampaSuTimeout = False

        'legge registro parametri e loga init
        LoadParametri()

        ' LoadParametri and LoadEstensioni run before ModoServer is tested below, and before the
        ' printer parameters are set.
        LoadEstensioni()

        ' Modello is empty and MaxColScontrinoHydra is 0 here, so the ImpostaParaStampante call
        ' that follows always takes its generic branch at startup: 16 display columns, 32 receipt
        ' columns and 20-character descriptors.
        Modello = ""
        MaxColScontrinoHydra = 0

        ' inizializzazione parametri stampante 
        ImpostaParaStampante()

        'inizio in non pausa
        CodaPausata = False

        'play flipper output
        T1sel = 0

        NotifyIcon1.Visible = False
        NotifyIcon1.ContextMenuStrip = Nothing

        WindowState = FormWindowState.Normal
        ' ModoServer 1 starts minimized and 3 starts with the queue paused. Mode 2 shows the tray
        ' icon with its menu and sets T1sel to 1, which enables Timer1 at the end of load. Any
        ' other value leaves a normal window.
        If ModoServer = 1 Then
            WindowState = FormWindowState.Minimized
        ElseIf ModoServer = 2 Then
            NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
            NotifyIcon1.Visible = True
            T1sel = 1
        ElseIf ModoServer = 3 Then
            CodaPausata = True
        End If

        ' An empty saved mask falls back to twelve "1" characters, one per technician button
        ' checked in AttivaTasti, so every button is allowed.
        PassTecnico = My.Settings.TecPass
        TecnicoAttiva = My.Settings.TecAtt
        If TecnicoAttiva.Length = 0 Then
            TecnicoAttiva = "111111111111"
        End If

        ' inizializza tasti
        DisattivaTastiMain()
        TecnicoLoggato = False
        ' All six procedure steps are cleared, while the step counter starts at 1 and not 0.
        aStepProcedura(0) = 0
        aStepProcedura(1) = 0
        aStepProcedura(2) = 0
        aStepProcedura(3) = 0
        aStepProcedura(4) = 0
        aStepProcedura(5) = 0
        nStepProcedura = 1

        ' LoadBloccaFumetto sets FumettoAttivo, which the Timer3 test at the end of this method
        ' reads, so it must run before that test.
        LoadBloccaAudio()
        LoadBloccaFumetto()

        ' inz var varie
        COMattiva = False
        StampanteConnessa = False
        ErroreStampante = False
        ErroGraveStampante = False
        FineCarta = False
        SportelloAperto = False
        DisplayDisconnesso = False
        StatoNonOK = False

        FumettoAperto = False
        FumettoTipo = 0

        AudioDisplay = 0
        AudioErroreGrave = 0
        AudioFineCarta = 0
        AudioSportello = 0

        RichiestaDatiIniziali = False
        FileInStampa = False
        CheckInCorso = False
        PathImporta = ""
        PathImportaAnnullato = ""
        t09Xce = False
        t09X_buf = ""
        RichiestaDatiInCorso = False
        LockKey = False
        DemoTecnicoAttiva = False
        FileTecnicoDel = False
        BMPcarico = False
        RTstatoMFoRT = ""
        RTinPeriodoInattivo = False
        StatoStampanteMF_RT = ""
        DataAttivazioneMF_RT = ""
        FlFattura = False
        FlNotCred = False
        FlSubTot = False
        ServerUDPbusy = False
        ServizioUDPattivo = False
        ChiudiServizioUDP = False
        ServizioTCPattivo = False
        RispostaTCP = ""
        RispostaComandoTCP = ""
        Importabusy = False
        ImportaAttivo = False
        lChiudiImporta = False
        lChiudiDaiFumetto = False
        DaiFumettoAttivo = False
        DaiFumettobusy = False
        ReadIva = False
        ReadRepa = False
        ' The import timestamp starts at the load time.
        DataOraImporta = Date.Now
        RiavviaImporta = False
        RestartComunicazione = False
        ' Unlike the flags around it, this starts True.
        RicaricaIVARepartiPagamenti = True
        PrimoCarattere = ""
        ModelloNewFW = False

        SalvaCartellaXMLcorr = ""
        SalvaCartellaXMLlott = ""
        ' Same 40 s value as the Timer_FinePI interval.
        TimeWaitPI = 40000
        InseManuale = False

        ' Timer3 (10 s) runs only when the balloon is enabled, and Timer1 runs only in tray mode.
        If FumettoAttivo = 1 Then Timer3.Enabled = True
        '  avvia comando stampa per partire automaticamente 
        If T1sel = 1 Then Timer1.Enabled = True
        ' Timer_Check starts last, so its first tick sees fully initialized state.
        Timer_Check.Enabled = True

        ' From here on, handlers that test linit treat the form as initialized.
        linit = False

    End Sub

    ''' <summary>
    ''' Every technician button is first enabled in the active colors, then each one whose mask
    ''' character is "0" is greyed out. Example: TecnicoAttiva "101111111110" disables Button202 and
    ''' Button215. A mask shorter than 11 characters skips all per-button checks, so every button
    ''' stays enabled, and characters after the twelfth are ignored.
    ''' </summary>
    Private Sub AttivaTasti()
        Button201.Enabled = True
        Button201.BackColor = Color.FromArgb(60, 60, 59)
        Button201.ForeColor = Color.FromArgb(52, 169, 225)

        Button202.Enabled = True
        Button202.BackColor = Color.FromArgb(60, 60, 59)
        Button202.ForeColor = Color.FromArgb(52, 169, 225)

        Button203.Enabled = True
        Button203.BackColor = Color.FromArgb(60, 60, 59)
        Button203.ForeColor = Color.FromArgb(52, 169, 225)

        Button204.Enabled = True
        Button204.BackColor = Color.FromArgb(60, 60, 59)
        Button204.ForeColor = Color.FromArgb(52, 169, 225)

        Button205.Enabled = True
        Button205.BackColor = Color.FromArgb(60, 60, 59)
        Button205.ForeColor = Color.FromArgb(52, 169, 225)

        Button206.Enabled = True
        Button206.BackColor = Color.FromArgb(60, 60, 59)
        Button206.ForeColor = Color.FromArgb(52, 169, 225)

        Button207.Enabled = True
        Button207.BackColor = Color.FromArgb(60, 60, 59)
        Button207.ForeColor = Color.FromArgb(52, 169, 225)

        Button208.Enabled = True
        Button208.BackColor = Color.FromArgb(60, 60, 59)
        Button208.ForeColor = Color.FromArgb(52, 169, 225)

        Button209.Enabled = True
        Button209.BackColor = Color.FromArgb(60, 60, 59)
        Button209.ForeColor = Color.FromArgb(52, 169, 225)

        Button210.Enabled = True
        Button210.BackColor = Color.FromArgb(60, 60, 59)
        Button210.ForeColor = Color.FromArgb(52, 169, 225)

        Button211.Enabled = True
        Button211.BackColor = Color.FromArgb(60, 60, 59)
        Button211.ForeColor = Color.FromArgb(52, 169, 225)

        Button215.Enabled = True
        Button215.BackColor = Color.FromArgb(60, 60, 59)
        Button215.ForeColor = Color.FromArgb(52, 169, 225)

        ' Button212 has no position in the mask and is always enabled here.
        Button212.Enabled = True

        If TecnicoAttiva.Length >= 11 Then

            ' An 11-character mask is padded in the field itself, not in a copy, so the twelfth
            ' position (Button215) defaults to allowed and the longer value stays in
            ' TecnicoAttiva.
            If TecnicoAttiva.Length = 11 Then TecnicoAttiva = TecnicoAttiva & "1"
            ' verifica singolarmente i tasti attivi 
            If TecnicoAttiva.Substring(0, 1) = "0" Then
                Button201.Enabled = False
                Button201.BackColor = Color.Gray
                Button201.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(1, 1) = "0" Then
                Button202.Enabled = False
                Button202.BackColor = Color.Gray
                Button202.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(2, 1) = "0" Then
                Button203.Enabled = False
                Button203.BackColor = Color.Gray
                Button203.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(3, 1) = "0" Then
                Button204.Enabled = False
                Button204.BackColor = Color.Gray
                Button204.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(4, 1) = "0" Then
                Button205.Enabled = False
                Button205.BackColor = Color.Gray
                Button205.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(5, 1) = "0" Then
                Button206.Enabled = False
                Button206.BackColor = Color.Gray
                Button206.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(6, 1) = "0" Then
                Button207.Enabled = False
                Button207.BackColor = Color.Gray
                Button207.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(7, 1) = "0" Then
                Button208.Enabled = False
                Button208.BackColor = Color.Gray
                Button208.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(8, 1) = "0" Then
                Button209.Enabled = False
                Button209.BackColor = Color.Gray
                Button209.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(9, 1) = "0" Then
                Button210.Enabled = False
                Button210.BackColor = Color.Gray
                Button210.ForeColor = Color.DarkGray
            End If

            If TecnicoAttiva.Substring(10, 1) = "0" Then
                Button211.Enabled = False
                Button211.BackColor = Color.Gray
                Button211.ForeColor = Color.DarkGray
            End If

            ' Button215 is also greyed out whenever ModelloNewFW is False, whatever the mask says.
            If TecnicoAttiva.Substring(11, 1) = "0" Or ModelloNewFW = False Then
                Button215.Enabled = False
                Button215.BackColor = Color.Gray
                Button215.ForeColor = Color.DarkGray
            End If


        End If

        ' These controls are enabled regardless of the mask, and TastiMainAttivi records that the
        ' main buttons are on.
        Button131.Enabled = True
        Button132.Enabled = True
        PictureBox4.Enabled = True
        TastiMainAttivi = True
    End Sub

    ''' <summary>
    ''' Only part of the buttons is disabled: Button201 and Button203 to Button206 are not touched,
    ''' so they keep their current state and colors.
    ''' </summary>
    Private Sub DisattivaTastiMain()
        Button202.Enabled = False
        Button207.Enabled = False
        Button208.Enabled = False
        Button209.Enabled = False
        Button210.Enabled = False
        Button211.Enabled = False
        Button212.Enabled = False
        Button215.Enabled = False
        Button131.Enabled = False
        Button132.Enabled = False
        PictureBox4.Enabled = False
        TastiMainAttivi = False
    End Sub

    ''' <summary>
    ''' The tray menu "open" entry shows the form again and restores it from minimized.
    ''' </summary>
    Private Sub ApriToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApriToolStripMenuItem.Click
        Me.Show()
        WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' The tray icon is hidden first, then the worker is closed and the serial port released, and
    ''' End terminates the process at once without further form events.
    ''' </summary>
    Private Sub EsciToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EsciToolStripMenuItem.Click
        NotifyIcon1.Visible = False
        Close_Worker()
        If SerialPort1.IsOpen = True Then SerialPort1.Close()
        End
    End Sub

#End Region

#Region "Impostazioni_per_le_varie_stampanti"

    ''' <summary>
    ''' Generic defaults are set first, and only then adjusted by model. The name test is
    ''' case-insensitive through ToUpper.
    ''' </summary>
    Private Sub ImpostaParaStampante()
        Dim i As Integer

        NrigheHeader = 12
        NrigheFooter = 5
        LogoHeader = True
        LogoFooter = True
        Npagamenti = 10      '   numero max pagamenti
        Nmessaggi = 10       '   numero max messaggi
        ' This fills 26 entries, indexes 0 to 25, with 1.
        For i = 0 To 25
            aParametriS(i) = 1
        Next
        Nreparti = 10        '   numero max repartri
        NPlu = 5000          '   num. max plu 

        ' inizializzazione dimensione descrittori plu e rep
        MaxR1 = 30              '   larghezza descrittore plu e reparto 
        MaxR2 = 30              '   larghezza descrittore plu e reparto 

        NumColoDisplay = 20
        MaxColScontrino = 48
        cPaperEnd = "2C"
        cSpoOpen = "33"
        cDispNok = "61"

        ' HYDRA, RT30 and DCR models keep the 20 display columns, 48 receipt columns and
        ' 30-character descriptors, and take MaxColScontrinoHydra only when it is positive.
        ' Example: "Hydra" with MaxColScontrinoHydra 0 gives 48 columns, and with 42 gives 42. Any
        ' other model gets 16, 32 and 20.
        If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Then
            If MaxColScontrinoHydra > 0 Then
                MaxColScontrino = MaxColScontrinoHydra
            End If
        Else
            NumColoDisplay = 16
            MaxColScontrino = 32
            MaxR1 = 20        '   larghezza descrittore plu e reparto 
            MaxR2 = 20        '   larghezza descrittore plu e reparto 
        End If

    End Sub

#End Region

#Region " Setting aspetto finestre "

    ''' <summary>
    ''' With audio on, it plays the click and arms Timer1 at 2000 ms with T1sel = 2 instead of
    ''' closing immediately; when muted it closes at once.
    ''' </summary>
    Private Sub PictureBox2_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox2.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If Not BloccaAudio Then
            T1sel = 2
            Timer1.Interval = 2000
            Timer1.Enabled = True
        Else
            Close()
        End If

    End Sub
    ' musica 
    Private Sub LoadBloccaAudio()
        ' Audio is muted exactly when the marker file BLOCCAAUDIO.ini exists in AppPath, and the
        ' speaker icon is chosen to match. Image.FromFile throws if the icon file is missing.
        Dim sFileName1 As String

        sFileName1 = AppPath & "\BLOCCAAUDIO.ini"
        BloccaAudio = File.Exists(sFileName1)
        If BloccaAudio = False Then
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/loudspeaker-003.png")
            PictureBox5.Image = img
        Else
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/loudspeaker-003_NO.png")
            PictureBox5.Image = img
        End If
    End Sub

    ' fumetto
    Private Sub LoadBloccaFumetto()
        ' Works like LoadBloccaAudio with the BLOCCAFUMETTO.ini marker, and also sets
        ' FumettoAttivo to 1 or 0, which Main_Load uses to decide whether Timer3 starts.
        Dim sFileName1 As String

        sFileName1 = AppPath & "\BLOCCAFUMETTO.ini"
        BloccaFumetto = File.Exists(sFileName1)
        If BloccaFumetto = False Then
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/BalloonSi.png")
            PictureBox44.Image = img
            FumettoAttivo = 1
        Else
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/BalloonNo.png")
            PictureBox44.Image = img
            FumettoAttivo = 0
        End If
    End Sub
    ''' <summary>
    ''' The click sound plays before the toggle, so it is heard only when audio was on. Muting
    ''' creates the marker file if it is absent, and unmuting deletes it if present, so the next
    ''' LoadBloccaAudio restores the same state.
    ''' </summary>
    Private Sub PictureBox5_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox5.Click
        Dim sFileName1 As String
        Dim bFileEsisteAudio As Boolean

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        sFileName1 = AppPath & "\BLOCCAAUDIO.ini"
        bFileEsisteAudio = File.Exists(sFileName1)
        If Not BloccaAudio Then
            BloccaAudio = True
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/loudspeaker-003_NO.png")
            PictureBox5.Image = img

            If bFileEsisteAudio = False Then
                Using sw As StreamWriter = New StreamWriter(sFileName1)
                    My.Application.DoEvents()
                    sw.WriteLine("AUDIO BLOCCATO")
                    sw.Close()
                End Using
            End If
        Else
            BloccaAudio = False
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/loudspeaker-003.png")
            PictureBox5.Image = img

            If bFileEsisteAudio Then File.Delete(sFileName1)
        End If
    End Sub
    ''' <summary>
    ''' This works like the audio toggle, but it also stops or starts the balloon service and sets
    ''' FumettoAttivo to match. The click sound still follows BloccaAudio, not BloccaFumetto.
    ''' </summary>
    Private Sub PictureBox44_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox44.Click
        Dim sFileName1 As String
        Dim bFileEsisteBalloon As Boolean

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")


        sFileName1 = AppPath & "\BLOCCAFUMETTO.ini"
        bFileEsisteBalloon = File.Exists(sFileName1)
        If Not BloccaFumetto Then
            BloccaFumetto = True
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/BalloonNo.png")
            PictureBox44.Image = img

            If bFileEsisteBalloon = False Then
                Using sw As StreamWriter = New StreamWriter(sFileName1)
                    My.Application.DoEvents()
                    sw.WriteLine("FUMETTO BLOCCATO")
                    sw.Close()
                End Using
            End If
            FumettoAttivo = 0
            StopDaiFumetto()
        Else
            BloccaFumetto = False
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/BalloonSi.png")
            PictureBox44.Image = img

            If bFileEsisteBalloon Then File.Delete(sFileName1)
            FumettoAttivo = 1
            StartDaiFumetto()
        End If
    End Sub
    ''' <summary>
    ''' Resets labels and form controls to a neutral state. The printer status icon is set to red
    ''' with the "not online" tooltip until other code updates it. The dependent spin controls and
    ''' combo box are disabled, the timeout spinner is set to 1000, and CheckBox92 is checked while
    ''' the other checkboxes are cleared.
    ''' </summary>
    Private Sub InitAll()
        TipoECR = 0
        Label1.Text = "Modello Stampante:"
        Label2.Text = "S/N:"
        Label327.Text = ""

        Label38.Text = "Versione FW: "

        ' imposta stato singoli flipper  
        Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/ICONE/tondo_rosso-003.png")
        ToolTip1.SetToolTip(PictureBox9, "STAMPANTE NON IN LINEA")
        PictureBox9.Image = img

        RadioButton101.Checked = False
        RadioButton102.Checked = False
        RadioButton103.Checked = False
        RadioButton104.Checked = False
        RadioButton11.Checked = False
        RadioButton12.Checked = False
        RadioButton13.Checked = False
        RadioButton1.Checked = False
        NumericUpDown9.Value = 0
        Label62.Enabled = False
        Label63.Enabled = False
        NumericUpDown9.Enabled = False
        ComboBox50.SelectedIndex = -1
        ComboBox50.Enabled = False
        NumericUpDown6.Value = 0
        NumericUpDown7.Value = 0
        NumericUpDown8.Value = 0
        NumericUpDown10.Value = 0
        Label64.Enabled = False
        Label65.Enabled = False
        NumericUpDown6.Enabled = False
        NumericUpDown7.Enabled = False
        NumericUpDown8.Enabled = False
        NumericUpDown10.Enabled = False
        NumericUpDown11.Value = 0
        NumericUpDown11.Enabled = False
        NumericUpDownTimeout.Value = 1000
        NumericUpDownTimeout.Enabled = True

        CheckBox91.Checked = False
        TextBox90.Text = ""
        TextBox91.Text = ""
        TextBox92.Text = ""
        TextBox136.Text = ""
        CheckBox93.Checked = False
        CheckBox94.Checked = False
        CheckBox95.Checked = False
        CheckBox96.Checked = False
        CheckBox97.Checked = False
        CheckBox98.Checked = False
        CheckBox99.Checked = False
        CheckBox100.Checked = False
        CheckBox101.Checked = False
        CheckBox102.Checked = False
        CheckBox103.Checked = False
        CheckBox104.Checked = False
        CheckBox105.Checked = False
        CheckBox92.Checked = True
        ListBox1.Items.Clear()
        ListBox4.Items.Clear()
        ListBox1.Enabled = True
    End Sub

    ''' <summary>
    ''' Makes sure curl.exe exists next to the program. When it is missing, the source is chosen
    ''' like this: if the registry CPU identifier contains "x86", the CURL_32 copy is used.
    ''' Otherwise the CURL_64 copy is used when C:\Windows\SysWOW64 exists, and the CURL_32 copy
    ''' when it does not.
    ''' </summary>
    Private Sub CheckCURL()
        Dim curlExe As String
        Dim bItaniumCurlX86 As Boolean
        Dim bFileExistsCurl As Boolean
        Dim CopyFromFile As String

        bFileExistsCurl = False
        curlExe = ""
        bItaniumCurlX86 = True
        CopyFromFile = ""

        curlExe = AppPath & "\curl.exe"
        Try
            ' An exception while checking the file is swallowed, and bFileExistsCurl stays False,
            ' which leads to a copy attempt.
            bFileExistsCurl = System.IO.File.Exists(curlExe)
        Catch ex As Exception

        End Try

        If Not bFileExistsCurl Then
            bItaniumCurlX86 = My.Computer.Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0").GetValue("Identifier").ToString().Contains("x86")
            If bItaniumCurlX86 Then
                CopyFromFile = AppPath & "\CURL_32\curl.exe"
            Else
                ' bFileExistsCurl is reused here to hold whether the SysWOW64 folder exists, not
                ' whether curl.exe exists.
                bFileExistsCurl = System.IO.Directory.Exists("C:\Windows\SysWOW64")
                If bFileExistsCurl Then
                    CopyFromFile = AppPath & "\CURL_64\curl.exe"
                Else
                    CopyFromFile = AppPath & "\CURL_32\curl.exe"
                End If
            End If

            Try
                ' File.Copy does not overwrite, and any failure, such as a missing source, is
                ' swallowed, so curl.exe may still be absent after this method returns.
                System.IO.File.Copy(CopyFromFile, curlExe)

            Catch ex As Exception

            End Try

        End If

    End Sub

#End Region

End Class
