' Two routines restore saved printer settings by reading a text file from
' PathSalvaFileConfigurazioni and sending commands built from it over the link chosen by CommType
' (1 RS232, 2 UDP, 3 TCP, 4 TCP_DCR). One replays every keyboard line of
' Configurazione_Tastiera.TXT. The other rebuilds a single Ethernet command from
' Configurazione.TXT, putting in the saved printer IP. Both show Panel28 and Label242 as a wait
' notice, retry a command whose reply starts with "1A", and finish on every path by clearing
' LockKey and TastoSeloTec, recolouring keys, re-enabling the display and restarting Timer2 at 200
' ms.
Imports System.Resources
Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set back to 0 on every exit path of both routines below.
    ''' </summary>
    Dim TastoSeloTec As Integer

    ''' <summary>
    ''' Folder holding both configuration files; each routine joins it with a fixed file name.
    ''' </summary>
    Dim PathSalvaFileConfigurazioni As String

    ''' <summary>
    ''' Wait panel, made visible during the send and hidden on every exit path.
    ''' </summary>
    Friend WithEvents Panel28 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Shows the current step; on a rejected keyboard command, the command text is appended and
    ''' later quoted in the error box.
    ''' </summary>
    Friend WithEvents Label242 As System.Windows.Forms.Label

    ''' <summary>
    ''' Sends each keyboard line of the saved file in file order and stops at the first transport
    ''' failure or rejected reply. It does not set LockKey or disable the keys itself, but it
    ''' releases them on all four exit paths.
    ''' </summary>
    Private Sub RipristinaTastieraDaXML6()
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Label242.Text = "Lettura File Configurazione Tastiera e invio configurazione..."
        Panel28.Visible = True

        Dim Path As String
        Dim ComandiXML As String

        Path = PathSalvaFileConfigurazioni
        ' Lets the wait cursor and panel paint before the blocking file read and sends.
        My.Application.DoEvents()
        Dim FilePathTec As String = System.IO.Path.Combine(Path, "Configurazione_Tastiera.TXT")

        Dim ErroreLetturaFileTec As Boolean = False

        ComandiXML = ""
        Try
            Using srTec As StreamReader = New StreamReader(FilePathTec)
                ' ReadToEnd takes the whole file on the first pass, so the loop runs at most once.
                ' An empty file leaves ComandiXML at "", no command is sent, and the success box
                ' is shown.
                While (Not srTec.EndOfStream)
                    ComandiXML = srTec.ReadToEnd()
                End While
                srTec.Close()
            End Using
        Catch ex As Exception
            ErroreLetturaFileTec = True
        End Try
        ' Any read error (missing file, bad path, access) lands here and abandons the restore
        ' before anything is sent.
        If ErroreLetturaFileTec = True Then
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Panel28.Visible = False
            Label242.Text = ""
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! File di configurazione tastiera corrotto! La richiesta di salvataggio configurazione su stampante è abbandonata.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True


            Exit Sub
        End If


        Dim EsciWh As Boolean = True
        Dim TrovaIndex As Integer = 0
        Dim ComandoFinale As String = ""
        Dim CommandOK As Boolean = False
        Dim Ripeti As Integer = 0
        Dim CommandoRitorno As String = ""

        ' Each pass consumes one "G/" match from ComandiXML. The loop ends when no text is left or
        ' no further "G/" or line break is found.
        While EsciWh = True

            ' Reset on every pass, so each command gets its own budget of up to 10 resends after
            ' "1A" (11 tries in all).
            Ripeti = 10
            If ComandiXML.Length = 0 Then
                EsciWh = False
            Else
                TrovaIndex = ComandiXML.IndexOf("G/")
                If TrovaIndex = -1 Then
                    ComandiXML = ""
                Else
                    ' ComandoFinale starts at "G/" and keeps it. The remaining text skips only 5
                    ' characters past the match, so the next search starts inside the current
                    ' line.
                    ComandoFinale = ComandiXML.Substring(TrovaIndex)
                    ComandiXML = ComandiXML.Substring(TrovaIndex + 5)

                    ' A command ends at the first CRLF after its "G/". A match with no CRLF after
                    ' it clears ComandiXML and is not sent.
                    TrovaIndex = ComandoFinale.IndexOf(Chr(13) & Chr(10))
                    If TrovaIndex = -1 Then
                        ComandiXML = ""
                    Else
                        ComandoFinale = ComandoFinale.Substring(0, TrovaIndex).Trim

ReInvioKeyCOM:
                        CommandOK = False
                        ' A CommType outside 1 to 4 leaves CommandOK False and takes the transport
                        ' error exit.
                        If CommType = 1 Then
                            CommandOK = InviaUnoRS232(ComandoFinale)
                        ElseIf CommType = 2 Then
                            CommandOK = InviaUnoUDP(ComandoFinale)
                        ElseIf CommType = 3 Then
                            CommandOK = InviaUnoTCP(ComandoFinale)
                        ElseIf CommType = 4 Then
                            CommandOK = InviaUnoTCP_DCR(ComandoFinale)
                        End If

                        If CommandOK = False Then
                            GoTo EsciConError7
                        Else
                            ' Only the first two characters of the reply in RitornaCom are
                            ' checked.
                            CommandoRitorno = RitornaCom.Substring(0, 2)
                            ' "1A" is retried after 50 ms. If the retry budget runs out, the error
                            ' box is shown without appending the command.
                            If CommandoRitorno = "1A" Then
                                If Ripeti = 0 Then
                                    GoTo InvioCommandError1
                                Else
                                    Ripeti -= 1
                                    System.Threading.Thread.Sleep(50)
                                    GoTo ReInvioKeyCOM
                                End If
                            ElseIf CommandoRitorno <> "00" And CommandoRitorno <> "46" Then
                                Label242.Text = Label242.Text & " Comando: " & ComandoFinale
                                GoTo InvioCommandError1
                            End If
                        End If
                    End If
                End If
            End If
        End While


        Me.Cursor = System.Windows.Forms.Cursors.Default
        Panel28.Visible = False
        Label242.Text = ""

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Invio configurazione TASTIERA alla stampante eseguito con successo.", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

        LockKey = False
        TastoSeloTec = 0
        SettaColoreTastiTec()
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub

InvioCommandError1:
        ' Called with the failing reply code before MsgCodice and MsgDescrizione are read for the
        ' message below.
        DammiPostaction(CommandoRitorno)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Panel28.Visible = False
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Invio configurazione TASTIERA alla stampante non riuscito! " & Label242.Text & " - Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

        Label242.Text = ""
        LockKey = False
        TastoSeloTec = 0
        SettaColoreTastiTec()
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub

' Reached when a send routine returns False, so no reply code is shown.
EsciConError7:
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Panel28.Visible = False
        Label242.Text = ""
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Invio configurazione TASTIERA alla stampante non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

        LockKey = False
        TastoSeloTec = 0
        SettaColoreTastiTec()
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub

    ''' <summary>
    ''' Locks the keys and stops Timer2 first, then sends one Ethernet command built from two lines
    ''' of the saved configuration.
    ''' </summary>
    Private Sub RipristinaParaEthernet()
        DisabilitaTastiDisplay()
        LockKey = True
        Timer2.Enabled = False

        Dim Path As String
        Dim ComandiXML As String

        Path = PathSalvaFileConfigurazioni
        Dim FilePathTec As String = System.IO.Path.Combine(Path, "Configurazione.TXT")

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Label242.Text = "Lettura Configurazione parametri Ethernet e invio parametri..."
        Panel28.Visible = True

        ComandiXML = ""
        Dim ErroreLetturaEthernet As Boolean = False
        Try
            Using srETH As StreamReader = New StreamReader(FilePathTec)
                While (Not srETH.EndOfStream)
                    ComandiXML = srETH.ReadToEnd()
                End While
                srETH.Close()
            End Using
        Catch ex As Exception
            ErroreLetturaEthernet = True
        End Try
        ' A read failure takes the empty branch and falls through to ErroreEthernet, so it reports
        ' a corrupted file just as a parse failure does.
        If ErroreLetturaEthernet = True Then
        Else
            Dim CommandSend As String
            Dim ComandoFinale As String
            Dim ComandoRitorno As String
            Dim IndirIP As String

            ' The value is taken from the first "ETHERNET" in the file, skipping the 8 characters
            ' of that word and then everything up to the next "=". It runs to the CRLF and is
            ' trimmed. A missing marker, "=" or CRLF goes to ErroreEthernet.
            Dim TrovaIndex As Integer = ComandiXML.IndexOf("ETHERNET")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            CommandSend = ComandiXML.Substring(TrovaIndex + 8)
            TrovaIndex = CommandSend.IndexOf("=")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            CommandSend = CommandSend.Substring(TrovaIndex + 1)
            TrovaIndex = CommandSend.IndexOf(Chr(13) & Chr(10))
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            CommandSend = CommandSend.Substring(0, TrovaIndex).Trim

            IndirIP = ""
            ' The same parse is run over the whole file for "IP STAMPANTE", which is 12 characters
            ' long.
            TrovaIndex = ComandiXML.IndexOf("IP STAMPANTE")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            IndirIP = ComandiXML.Substring(TrovaIndex + 12)
            TrovaIndex = IndirIP.IndexOf("=")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            IndirIP = IndirIP.Substring(TrovaIndex + 1)
            TrovaIndex = IndirIP.IndexOf(Chr(13) & Chr(10))
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            IndirIP = IndirIP.Substring(0, TrovaIndex).Trim

            ComandoFinale = ""
            ' The first three "/" fields are kept trimmed. The fourth is dropped and replaced by
            ' IndirIP, and everything after the fourth "/" is kept as is. Fewer than four slashes
            ' counts as a corrupted file.
            TrovaIndex = CommandSend.IndexOf("/")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            ComandoFinale = CommandSend.Substring(0, TrovaIndex).Trim & "/"
            CommandSend = CommandSend.Substring(TrovaIndex + 1)

            TrovaIndex = CommandSend.IndexOf("/")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            ComandoFinale = ComandoFinale & CommandSend.Substring(0, TrovaIndex).Trim & "/"
            CommandSend = CommandSend.Substring(TrovaIndex + 1)

            TrovaIndex = CommandSend.IndexOf("/")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            ComandoFinale = ComandoFinale & CommandSend.Substring(0, TrovaIndex).Trim & "/"
            CommandSend = CommandSend.Substring(TrovaIndex + 1)

            ComandoFinale = ComandoFinale & IndirIP & "/"
            TrovaIndex = CommandSend.IndexOf("/")
            If TrovaIndex = -1 Then GoTo ErroreEthernet
            CommandSend = CommandSend.Substring(TrovaIndex + 1)

            ' Example: ETHERNET value "A/B/C/D/E" with IP "X" gives "\/1/A/B/C/X/E/".
            ComandoFinale = "\/1/" & ComandoFinale & CommandSend & "/"

            ' This single command gets up to 10 resends 50 ms apart while the reply starts with
            ' "1A".
            Dim Ripeti As Integer = 10
            Dim CommandOK As Boolean = False

ReInvioKeyCOM2:

            CommandOK = False
            If CommType = 1 Then
                CommandOK = InviaUnoRS232(ComandoFinale)
            ElseIf CommType = 2 Then
                CommandOK = InviaUnoUDP(ComandoFinale)
            ElseIf CommType = 3 Then
                CommandOK = InviaUnoTCP(ComandoFinale)
            ElseIf CommType = 4 Then
                CommandOK = InviaUnoTCP_DCR(ComandoFinale)
            End If

            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' A transport failure is shown only as a warning. The command may already have changed
            ' the printer's network settings and so cut the link.
            If CommandOK = False Then
                Panel28.Visible = False
                Label242.Text = ""
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Sono stati inviati i parametri di configurazione Ethernet alla stampante ma potrebbe non essere più presente la connessione con l'app telreRio! Verificare e, se necessario, chiudere telreRio e riavviarlo con le nuove impostazioni di rete.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()

                LockKey = False
                TastoSeloTec = 0
                SettaColoreTastiTec()
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            Else
                ComandoRitorno = RitornaCom.Substring(0, 2)
                ' Only "00" counts as success here; unlike the keyboard restore, "46" leads to
                ' ConfigFallita.
                If ComandoRitorno = "00" Then
                    GoTo ConfigOK
                ElseIf ComandoRitorno = "1A" Then
                    If Ripeti = 0 Then
                        GoTo ConfigFallita
                    Else
                        Ripeti -= 1
                        System.Threading.Thread.Sleep(50)
                        GoTo ReInvioKeyCOM2
                    End If
                Else
                    GoTo ConfigFallita
                End If

            End If
ConfigOK:
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Panel28.Visible = False
            Label242.Text = ""
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Invio configurazione parametri Ethernet alla stampante eseguito con successo.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub

ConfigFallita:
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Panel28.Visible = False
            Label242.Text = ""

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Invio dei parametri di configurazione Ethernet alla stampante RT non riuscito!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        End If
' Reached by the parse failures above and by the fall-through after a read error.
ErroreEthernet:
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Panel28.Visible = False
        Label242.Text = ""

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! File di configurazione contenente i parametri Ethernet corrotto!", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

        LockKey = False
        TastoSeloTec = 0
        SettaColoreTastiTec()
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub


    End Sub

End Class
