' Pannello del Tecnico: ogni lavoro dal suo tasto, come lo raggiunge l'utente (Main, Button212, password),
' contro la stampante sostitutiva. Ciò che la stampante tiene si vede solo dal programma: messaggi, etichette,
' file scritti e, per rileggere, la console SF20 del Tecnico stesso.
Imports System.Reflection
Imports System.Threading
Imports telreRio

''' <summary>
''' Each Fact reaches the Tecnico form through Main, as a user would. xUnit builds a new instance
''' per test and calls Dispose after it, so all cross-test state lives in the Shared members and in
''' the running forms. Every form access is wrapped in Esegui, and the forms are expected to stay
''' open between tests.
''' </summary>
Public Class TecnicoTests
    Implements IDisposable

    ''' <summary>
    ''' Main's My.Forms default instance is the object the program itself shows, so the tests see
    ''' and click the real window.
    ''' </summary>
    Private Shared ReadOnly Property M As Main
        Get
            Return Global.telreRio.My.MyProject.Forms.Main
        End Get
    End Property
    ''' <summary>
    ''' Each read of a My.Forms default instance creates a new Tecnico once the previous one is
    ''' closed or disposed. Checks of whether it is open therefore go through Aperto, not through T.
    ''' </summary>
    Private Shared ReadOnly Property T As Tecnico
        Get
            Return Global.telreRio.My.MyProject.Forms.Tecnico
        End Get
    End Property
    ''' <summary>
    ''' Looks only at the open forms. This avoids touching T, which would create a hidden Tecnico
    ''' just to ask the question.
    ''' </summary>
    Private Shared Function Aperto() As Boolean
        Return Application.OpenForms.OfType(Of Tecnico).Any
    End Function

    ''' <summary>Risposta alla prossima finestra di scelta file (Nothing = Annulla), data da un timer come ai MsgBox.</summary>
    Private Shared FileScelto As String
    ''' <summary>
    ''' Created once by the first Apri, on the thread that runs the forms, so that its ticks run
    ''' where the dialogs live. Dispose disposes it and clears it, so the next test creates it
    ''' again.
    ''' </summary>
    Private Shared rispostaFile As System.Windows.Forms.Timer

    ''' <summary>
    ''' On each tick it looks for a visible form of type DialogForm whose private owner field holds
    ''' a FileDialog. If FileScelto is set, it types that path into the dialog's name box and clicks
    ''' the Open/Save button; otherwise it clicks Cancel. The form list is copied first because the
    ''' click closes the dialog and changes Application.OpenForms during the loop.
    ''' </summary>
    Private Shared Sub RispondiFile(sender As Object, e As EventArgs)
        Const nascosto = BindingFlags.NonPublic Or BindingFlags.Instance
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType.Name <> "DialogForm" OrElse Not f.Visible Then Continue For
            Dim d = TryCast(f.GetType.GetField("owner", nascosto).GetValue(f), FileDialog)
            If d Is Nothing Then Continue For
            If FileScelto IsNot Nothing Then CType(GetType(FileDialog).GetField("fileNameComboBox", nascosto).GetValue(d), ComboBox).Text = FileScelto
            CType(GetType(FileDialog).GetField(If(FileScelto Is Nothing, "cancelButton", "openSaveButton"), nascosto).GetValue(d), Button).PerformClick()
            ' One answer serves one dialog. Clearing FileScelto means any further dialog, even in
            ' the same tick, is cancelled unless a test sets a new path first.
            FileScelto = Nothing
        Next
    End Sub

    ''' <summary>Attende che la stampante sostitutiva appena avviata accetti collegamenti (sotto carico tarda).</summary>
    Private Shared Sub AttendiStampante()
        ' Tries a connection every 200 ms for up to 60 seconds. It returns as soon as one
        ' connection succeeds, or silently at the deadline, in which case the later Attendi checks
        ' fail with their own message.
        Dim fine = DateTime.Now.AddSeconds(60)
        Do
            Try
                ' The connection is closed at once; it only proves that the port is listening.
                Using c As New Net.Sockets.TcpClient("127.0.0.1", Porta)
                    Return
                End Using
            Catch ex As Exception
                Thread.Sleep(200)
            End Try
        Loop While DateTime.Now < fine
    End Sub

    ''' <summary>
    ''' Apre il Tecnico da Main (Button212, conferma, password se chiesta), Main mostrato e collegato. Per un altro
    ''' firmware la stampante sostitutiva riparte, e i dati che Main ne legge solo all'avvio (v/) prendono i suoi
    ''' valori: Main non si riavvia (la sua chiusura termina il processo).
    ''' </summary>
    Private Shared Sub Apri(Optional fw As String = "new")
        ' Main counts as started if it is among the open forms. Only the first test in the process
        ' finds it absent, and only then does it start the printer, wait for it and call
        ' ScriviIni(3) before Main is shown.
        Dim avviato As Boolean
        Esegui(Sub() avviato = Application.OpenForms.OfType(Of Main).Any)
        If Not avviato Then AvviaStampante("new") : AttendiStampante() : ScriviIni(3)
        Esegui(Sub()
                   ' The timer is created inside Esegui, so its Tick runs on the same message loop
                   ' as the file dialogs it has to answer.
                   If rispostaFile Is Nothing Then
                       rispostaFile = New System.Windows.Forms.Timer With {.Interval = 100}
                       AddHandler rispostaFile.Tick, AddressOf RispondiFile
                       rispostaFile.Start()
                   End If
                   If Not avviato Then M.Show()
                   Assert.True(Attendi(Function() StampanteConnessa AndAlso M.Visible AndAlso M.Button212.Enabled, 60), "Main non collegato")
                   ' A firmware change restarts the printer, and Main's flags are set by hand to
                   ' what it would have read at startup. For example, Apri("old") with
                   ' ModelloNewFW True gives True <> False, so the printer restarts as "old",
                   ' ModelloNewFW becomes False and VersioneFW becomes "F069.30". Timer_Check is
                   ' switched off before the restart.
                   If ModelloNewFW <> (fw = "new") Then
                       M.Timer_Check.Enabled = False
                       AvviaStampante(fw)
                       AttendiStampante()
                       ModelloNewFW = (fw = "new")
                       VersioneFW = If(ModelloNewFW, "OV01.11G", "F069.30")
                   End If
                   Premi212()
                   ' The password panel appears only when Main asks for it. Otherwise Button212
                   ' has already opened the Tecnico, and the test goes straight to waiting for it.
                   If M.Panel222.Visible Then
                       M.TextBox801.Text = PassTecnico
                       M.Button802.PerformClick()
                   End If
                   ' Button416 being enabled is taken as the sign that the Tecnico has finished
                   ' opening. Messaggi is cleared afterwards, so each test sees only the messages
                   ' caused by its own clicks.
                   Assert.True(Attendi(Function() Aperto() AndAlso T.Visible AndAlso T.Button416.Enabled, 60), "Tecnico non si apre")
                   Messaggi.Clear()
               End Sub)
    End Sub

    ''' <summary>Button212 (e la sua conferma): non fa nulla mentre Main serve la cartella di stampa, e si ripreme.</summary>
    Private Shared Sub Premi212()
        Messaggi.Clear()
        ' The click happens inside the polled condition. A press that Main ignores while busy with
        ' its print folder is simply repeated on the next poll, until the password panel shows or
        ' the Tecnico is open, for up to 60 seconds.
        Assert.True(Attendi(Function()
                                If M.Visible AndAlso Not M.Panel222.Visible Then M.Button212.PerformClick()
                                Return M.Panel222.Visible OrElse Aperto()
                            End Function, 60), "Button212 non apre")
    End Sub

    ''' <summary>Chiude il Tecnico col suo tasto ESCI: Main torna e si ricollega (alla stampante col firmware nuovo).</summary>
    Private Shared Sub Chiudi()
        ' Any open firmware-update window is closed first. If the Tecnico is already closed,
        ' nothing else happens, so Dispose may call this again after a test that closed it itself.
        Esegui(Sub()
                   For Each f In Application.OpenForms.OfType(Of AggiornamentoFW).ToList()
                       f.Close()
                   Next
                   If Not Aperto() Then Return
                   ' The printer goes back to the new firmware before ESCI is pressed, and the
                   ' flags are reset to match. Main therefore reconnects to the same printer every
                   ' test starts from, and any VersioneFW set by a test is undone here.
                   If Not ModelloNewFW Then
                       AvviaStampante("new")
                       AttendiStampante()
                   End If
                   ModelloNewFW = True
                   VersioneFW = "OV01.11G"
                   T.Button414.PerformClick()
                   Assert.True(Attendi(Function() Not Aperto() AndAlso M.Visible AndAlso StampanteConnessa, 60), "Main non torna")
               End Sub)
    End Sub

    ''' <summary>Dopo ogni test il Tecnico è chiuso, Main si ricollega alla stampante senza tramite e le finestre di scelta file non hanno più risposta di qui.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restored before Chiudi, so that the Main which reconnects on ESCI, and the next Tecnico,
        ' use the printer's own port again instead of the command-recording port set by a test.
        PortaUDP = Porta
        Chiudi()
        Esegui(Sub()
                   If rispostaFile IsNot Nothing Then rispostaFile.Dispose()
                   rispostaFile = Nothing
               End Sub)
    End Sub

    ''' <summary>Un comando dalla console SF20 del Tecnico (Button410, TextBox122, Button87): la risposta in ListBox6.</summary>
    Private Shared Function SF20(comando As String) As String
        ' Requires the Tecnico to be open and the call to run on its thread. The console panel is
        ' opened only if it is hidden.
        If Not T.Panel304.Visible Then T.Button410.PerformClick()
        T.TextBox122.Text = comando
        T.Button87.PerformClick()
        ' The console test shows that the list starts with "COMANDO inviato: ", the command and
        ' "RISPOSTA ricevuta:", so item 3 is the printer's reply, or the text the program shows
        ' when there is none.
        Return T.ListBox6.Items(3).ToString
    End Function
    Private Shared Function Campo(risposta As String, i As Integer) As String
        ' Drops the first nine characters of a reply and returns the i-th "/"-separated field of
        ' the rest. For a remainder "a/b/c", i = 1 gives "b".
        Return risposta.Substring(9).Split("/"c)(i)
    End Function
    ''' <summary>Attende dal thread del test, con brevi Esegui, mentre le finestre sono in un ciclo o in un MsgBox.</summary>
    Private Shared Function Finche(condizione As Func(Of Boolean)) As Boolean
        ' Polls every 100 ms for up to 60 seconds and returns False at the deadline. Each check is
        ' a separate short Esegui, so nothing here blocks a form that is inside a modal loop.
        Dim fine = DateTime.Now.AddSeconds(60)
        Do
            Dim ok As Boolean
            Esegui(Sub() ok = condizione())
            If ok Then Return True
            Thread.Sleep(100)
        Loop While DateTime.Now < fine
        Return False
    End Function
    Private Shared Function Detto(testo As String) As Boolean
        ' A substring match against every collected message, so a test can check part of a longer
        ' text.
        Return Messaggi.Any(Function(x) x.Contains(testo))
    End Function

    <Fact>
    Public Sub Chiusura_riporta_Main_che_si_ricollega_e_stampa()
        Apri()
        Chiudi()
        Dim risposta = Path.Combine(Cartella, "Cartella_LOG", "Response_tecnico.xml")
        ' The old response is deleted so that File.Exists can only be satisfied by the print that
        ' follows.
        File.Delete(risposta)
        File.WriteAllText(Path.Combine(Cartella, "Cartella_Stampa", "tecnico.txt"), "3/S/ACQUA//1/1.00/1////0/" & vbCrLf & "5/1/0////PC//" & vbCrLf)
        Esegui(Sub() Assert.True(Attendi(Function() File.Exists(risposta), 90), "Main non stampa dopo il Tecnico"))
        ' A short pause before reading, so the test does not read a response file that is still
        ' being written.
        Thread.Sleep(500)
        ' Spaces are removed and the text is upper-cased before the match, so layout and case of
        ' the XML do not matter.
        Assert.Contains("<ESITO>OK</ESITO>", File.ReadAllText(risposta).Replace(" ", "").ToUpper)
    End Sub

    <Fact>
    Public Sub Configurazione_letta_su_file_e_rinviata_alla_stampante()
        Dim dir = Path.Combine(Cartella, "Configurazione")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        ' A department name with the time in it proves on re-read that the value came back from
        ' the printer, not from a leftover file.
        Dim conf = Path.Combine(dir, "Configurazione.TXT"), nome = "PROVA " & DateTime.Now.ToString("HHmmss")
        ' Il Tecnico si collega, all'apertura, al tramite che annota i comandi: Main, che all'avvio rilegge la porta, è già su.
        Apri()
        Chiudi()
        ' Comandi is filled from this port, and it is checked later for the exact header and
        ' footer commands.
        PortaUDP = PortaTramite()
        Apri()
        Esegui(Sub()
                   ' The path is set before the click because the file dialog opens inside
                   ' Button401's handler and is answered by the timer.
                   FileScelto = conf
                   T.Button401.PerformClick()
                   Assert.True(T.Panel307.Visible AndAlso T.Button18.Text = "AVVIA LETTURA")
                   T.Button18.PerformClick()
                   Assert.True(Detto("Lettura configurazione stampante eseguita con successo"))
                   Dim testo = File.ReadAllText(conf)
                   ' The read file starts with model and firmware, separated by ';', then a line
                   ' beginning with TELRERIO. Other tests change exactly these two values to get
                   ' the file rejected.
                   Assert.StartsWith("Hydra RT;OV01.11G;" & vbCrLf & "TELRERIO", testo)
                   ' Rinvio con un reparto cambiato e un tasto della tastiera; poi si rilegge.
                   File.WriteAllText(conf, Text.RegularExpressions.Regex.Replace(testo, "REPARTO1=[^;]*;", "REPARTO1=" & nome & ";"))
                   ' Command G/30 writes 123 into key 30. The test later reads it back with B/30/,
                   ' whose field 1 must then be "123".
                   File.WriteAllText(Path.Combine(dir, "Configurazione_Tastiera.TXT"), "G/30/1/0/123/" & vbCrLf)
                   Messaggi.Clear()
                   FileScelto = conf
                   T.Button403.PerformClick()
                   Assert.True(T.Panel307.Visible AndAlso T.Button18.Text = "INVIA CONFIGURAZIONE")
                   Assert.True(T.CheckBox14.Checked AndAlso Not T.CheckBox13.Enabled AndAlso Not T.CheckBox15.Enabled)
                   T.Button18.PerformClick()
                   Assert.True(Detto("Invio configurazione alla stampante eseguito con successo"), String.Join(" | ", Messaggi))
                   FileScelto = conf
                   T.Button401.PerformClick()
                   T.Button18.PerformClick()
                   Assert.Contains("REPARTO1=" & nome & ";", File.ReadAllText(conf))
                   Assert.Equal("123", Campo(SF20("B/30/"), 1))
                   ' Un logo più alto delle 512 righe è rifiutato, e l'invio della configurazione prosegue. Il file è
                   ' un PNG: Mono non legge la risoluzione di un BMP, che il programma copia.
                   ' Una "/" in un'intestazione o una cortesia va come "~", senza spostare i campi del comando.
                   Using b As New Drawing.Bitmap(8, 600)
                       b.SetResolution(96, 96)
                       b.Save(Path.Combine(dir, "BMP01.BMP"), Drawing.Imaging.ImageFormat.Png)
                   End Using
                   testo = File.ReadAllText(conf)
                   ' These Replace calls match only empty HEADER1 and FOOTER1 lines, which the
                   ' read file has. The result must reach the printer as "H/1/VIA ROMA 1~A/0//"
                   ' and "#/1/GRAZIE~CIAO/0/0//0/".
                   File.WriteAllText(conf, testo.Replace("HEADER1=" & vbCrLf, "HEADER1=VIA ROMA 1/A;1;" & vbCrLf).Replace("FOOTER1=" & vbCrLf, "FOOTER1=GRAZIE/CIAO;1;0;" & vbCrLf))
                   Messaggi.Clear()
                   ' Comandi is accessed under SyncLock because it is shared with whatever fills
                   ' it from the recording port. It is cleared so that only this send's commands
                   ' are checked.
                   SyncLock Comandi
                       Comandi.Clear()
                   End SyncLock
                   FileScelto = conf
                   T.Button403.PerformClick()
                   T.Button18.PerformClick()
                   ' The logo is deleted once the send is done, so later sends in this test run
                   ' without it.
                   File.Delete(Path.Combine(dir, "BMP01.BMP"))
                   Assert.True(Detto("Scrittura del logo in posizione 0 non riuscita!"), String.Join(" | ", Messaggi))
                   Assert.True(Detto("Invio configurazione alla stampante eseguito con successo"))
                   SyncLock Comandi
                       Assert.Contains(Comandi, Function(c) c.Contains("H/1/VIA ROMA 1~A/0//"))
                       Assert.Contains(Comandi, Function(c) c.Contains("#/1/GRAZIE~CIAO/0/0//0/"))
                   End SyncLock
                   ' Una riga ALIQUOTE_IVA con meno di 36 campi rifiuta il file.
                   File.WriteAllText(conf, Text.RegularExpressions.Regex.Replace(testo, "ALIQUOTE_IVA=[^\r\n]*", "ALIQUOTE_IVA=22;10;"))
                   Messaggi.Clear()
                   FileScelto = conf
                   T.Button403.PerformClick()
                   T.Button18.PerformClick()
                   Assert.True(Detto("File di configurazione corrotto!"), String.Join(" | ", Messaggi))
                   ' Il file letto ha intestazioni e cortesie vuote (non si leggono): la stampante riparte com'era.
                   FermaStampante()
                   AvviaStampante("new")
                   AttendiStampante()
               End Sub)
    End Sub

    <Fact>
    Public Sub Configurazione_di_altro_firmware_o_modello_rifiutata_e_annullabile()
        Dim dir = Path.Combine(Cartella, "ConfigurazioneAltra")
        Directory.CreateDirectory(dir)
        Dim conf = Path.Combine(dir, "Configurazione.TXT")
        Apri()
        Esegui(Sub()
                   ' Each entry is the file's first line and the expected message, split on "|".
                   ' "OV01.11" differs from the printer's "OV01.11G", and "Helios RT" differs from
                   ' the model "Hydra RT".
                   For Each prova In {"Hydra RT;OV01.11;|Firmware non compatibile", "Helios RT;OV01.11G;|non corrispondente al modello"}
                       File.WriteAllText(conf, prova.Split("|"c)(0) & vbCrLf & "TELRERIO" & vbCrLf)
                       Messaggi.Clear()
                       FileScelto = conf
                       T.Button403.PerformClick()
                       T.Button18.PerformClick()
                       Assert.True(Detto(prova.Split("|"c)(1)), String.Join(" | ", Messaggi))
                   Next
                   ' Button17 chiude il pannello aperto da Button401 e libera i tasti.
                   FileScelto = conf
                   T.Button401.PerformClick()
                   Assert.True(T.Panel307.Visible)
                   T.Button17.PerformClick()
                   Assert.False(T.Panel307.Visible)
                   ' A reply starting with "00" shows that the console still reaches the printer
                   ' after the cancelled panel.
                   Assert.StartsWith("00", SF20("t/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Collaudo_passi_1_5_e_riepilogo_con_lo_stato_del_giornale()
        Apri()
        Esegui(Sub()
                   T.Button402.PerformClick()
                   T.Button2.PerformClick()                ' dal passo 1
                   Assert.True(T.Panel301.Visible AndAlso T.Label11.Text.Contains("Step 1 di 6"))
                   ' An empty amount must be refused with a message and leave the wizard on step
                   ' 1. "1,50" is then written with the comma as the decimal separator.
                   T.TextBox1.Text = ""
                   T.Button3.PerformClick()
                   Assert.True(Detto("Inserire l'importo") AndAlso T.Label11.Text.Contains("Step 1 di 6"))
                   T.TextBox1.Text = "1,50"
                   T.Button3.PerformClick()
                   Assert.Contains("Step 2 di 6", T.Label11.Text)
                   T.TextBox2.Text = "2"
                   T.ComboBox1.SelectedIndex = 0
                   T.Button4.PerformClick()
                   Assert.Contains("Step 3 di 6", T.Label11.Text)
                   T.Button5.PerformClick()
                   Assert.Contains("Step 4 di 6", T.Label11.Text)
                   T.Button6.PerformClick()
                   Assert.Contains("Step 5 di 6", T.Label11.Text)
                   T.Button7.PerformClick()                ' giornale elettronico: Timer3_Tick
                   Assert.Contains("Step 6 di 6", T.Label11.Text)
                   ' The step-6 summary shows the journal data that step 5 read: journal number,
                   ' free space and an expiry date with its remaining days, while all five
                   ' pictures are visible.
                   Assert.Equal("DFGE numero 1", T.Label26.Text)
                   Assert.Matches("^Spazio libero [1-9][0-9]*$", T.Label27.Text)
                   Assert.Matches("^Scadenza 01/01/20[0-9]{2} \([0-9]+ giorni\)$", T.Label28.Text)
                   Assert.True({T.PictureBox9, T.PictureBox10, T.PictureBox11, T.PictureBox12, T.PictureBox13}.All(Function(p) p.Visible))
                   T.Button8.PerformClick()
                   Assert.False(T.Panel301.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub Chiusura_giornaliera_fa_un_nuovo_azzeramento()
        Apri()
        Esegui(Sub()
                   ' Field 2 of the i/ reply is the counter that a daily closure must raise by
                   ' exactly one. For example, 41 before Button404 must read 42 after.
                   Dim z = CInt(Campo(SF20("i/"), 2))
                   T.Button404.PerformClick()
                   Assert.True(Detto("Invio Chiusura giornaliera eseguito con successo"))
                   Assert.Equal(z + 1, CInt(Campo(SF20("i/"), 2)))
               End Sub)
    End Sub

    <Fact>
    Public Sub Con_un_documento_aperto_chiusura_e_orario_rifiutati_col_codice()
        Apri()
        Esegui(Sub()
                   ' The sale command leaves a fiscal document open. Finally cancels it with "+/"
                   ' even if an assertion fails, so that the following tests do not start with a
                   ' document open.
                   Assert.StartsWith("00", SF20("3/S/PROVA//1/1.00/1///0/"))
                   Try
                       Messaggi.Clear()
                       T.Button404.PerformClick()
                       Assert.True(Detto("Documento fiscale aperto"))
                       T.Button408.PerformClick()
                       Assert.True(Detto("allineamento orario della stampante non eseguita!  Errore in Risposta"))
                   Finally
                       Assert.StartsWith("00", SF20("+/"))     ' annulla il documento
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Totali_venduto_chiesti_con_conferma()
        Apri()
        Esegui(Sub()
                   T.Button405.PerformClick()              ' la risposta a x/1 non si mostra: la conferma, poi tasti liberi
                   ' Assert.Single requires exactly one message, the confirmation, and so no error
                   ' message as well.
                   Assert.Contains("Stampa dei Totali Venduto", Assert.Single(Messaggi))
                   Assert.StartsWith("00", SF20("t/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Scontrini_di_esempio_sfogliati_e_stampati()
        Apri()
        Esegui(Sub()
                   ' Field 1 of the X/ reply counts documents. The failed first print must not add
                   ' to it, and the second example adds two.
                   Dim documenti = CInt(Campo(SF20("X/"), 1))
                   T.Button406.PerformClick()
                   Assert.True(Attendi(Function() T.Panel302.Visible, 30))
                   Assert.Equal("Beni in sospeso - ACCONTO", T.Label41.Text)
                   Messaggi.Clear()
                   T.Button21.PerformClick()               ' nessun reparto 0% N4 nella sostitutiva
                   Assert.True(Detto("Impossibile stampare lo Scontrino di esempio"))
                   T.Button19.PerformClick()
                   T.Button19.PerformClick()
                   T.Button20.PerformClick()
                   ' After Button19 twice and Button20 once, the label must show CONSEGNA BENE.
                   ' One more Button19 moves it to the example without the goods.
                   Assert.Equal("Beni in sospeso - CONSEGNA BENE", T.Label41.Text)
                   T.Button19.PerformClick()
                   Assert.Equal("Acconto senza individuazione del Bene", T.Label41.Text)
                   Messaggi.Clear()
                   T.Button21.PerformClick()
                   Assert.True(Detto("adeguare lo Scontrino"))
                   Assert.Single(Messaggi)
                   Assert.Equal(documenti + 2, CInt(Campo(SF20("X/"), 1)))      ' due scontrini nell'esempio
               End Sub)
    End Sub

    <Fact>
    Public Sub Messaggio_a_display_inviato()
        Apri()
        Esegui(Sub()
                   T.Button407.PerformClick()              ' nessun comando rilegge il display: la conferma e nessun errore
                   Assert.Contains("2 righe di avviso", Assert.Single(Messaggi))
                   Assert.StartsWith("00", SF20("t/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Orario_della_stampante_allineato_al_PC()
        Apri()
        Esegui(Sub()
                   ' Minutes between the printer's time, field 1 of t/ read as hhmmss, and the
                   ' PC's time of day. For example, at 10:00 the printer is set to 16:00, giving
                   ' 360 minutes, above 60. After alignment the gap must be under 2 minutes.
                   Dim scarto = Function() Math.Abs((TimeSpan.ParseExact(Campo(SF20("t/"), 1), "hhmmss", Nothing) - DateTime.Now.TimeOfDay).TotalMinutes)
                   ' Field 0 of the t/ reply is sent back unchanged, so only the time moves.
                   SF20("T/" & Campo(SF20("t/"), 0) & "/" & DateTime.Now.AddHours(6).ToString("HHmmss") & "/")
                   Assert.True(scarto() > 60)
                   T.Button408.PerformClick()
                   Assert.True(Detto("allineamento orario della stampante eseguita con successo"))
                   Assert.True(scarto() < 2)
               End Sub)
    End Sub

    <Fact>
    Public Sub Numero_fattura_letto_e_impostato_solo_sul_firmware_vecchio()
        Apri("new")
        Esegui(Sub()
                   T.Button409.PerformClick()
                   Assert.True(Detto("non disponibile per la tipologia di FW") AndAlso Not T.Panel303.Visible)
               End Sub)
        Chiudi()
        Apri("old")
        Esegui(Sub()
                   T.Button409.PerformClick()
                   Assert.True(T.Panel303.Visible)
                   ' Label54 shows the last invoice number, and the value entered is the next one.
                   ' Entering ultima+25, for example 125 after 100, must read back as 124.
                   Dim ultima = CLng(T.Label54.Text)
                   T.TextBox162.Text = (ultima + 25).ToString
                   T.Button134.PerformClick()
                   Assert.True(Detto("Impostazione nuovo Numero di Fattura eseguita con successo"))
                   T.Button409.PerformClick()
                   Assert.Equal((ultima + 24).ToString, T.Label54.Text)
                   Messaggi.Clear()
                   ' A number below the current one must be refused.
                   T.TextBox162.Text = "1"
                   T.Button134.PerformClick()
                   Assert.True(Detto("Numero di Fattura non corretto"))       ' codice 6D
               End Sub)
    End Sub

    <Fact>
    Public Sub Console_SF20_comando_singolo_file_di_comandi_e_registro_salvato()
        Dim comandi = Path.Combine(Cartella, "comandi_tecnico.txt"), registro = Path.Combine(Cartella, "registro_tecnico.txt")
        ' The second command has no trailing "/" and a blank line sits between the two commands.
        ' Both values must still be written, as B/40/ and B/41/ show afterwards.
        File.WriteAllText(comandi, "G/40/1/0/77/" & vbCrLf & vbCrLf & "G/41/1/0/78" & vbCrLf)
        File.Delete(registro)
        Apri()
        Esegui(Sub()
                   T.Button410.PerformClick()
                   T.Button87.PerformClick()
                   Assert.True(Detto("Inserire il Comando SF20"))
                   ' "t" is shown in the list as "t/", so the console adds the missing separator.
                   T.TextBox122.Text = "t"
                   T.Button87.PerformClick()
                   Assert.Equal({"COMANDO inviato: ", "t/", "RISPOSTA ricevuta:"}, T.ListBox6.Items.Cast(Of Object).Take(3).Select(Function(x) x.ToString))
                   Assert.StartsWith("00/", T.ListBox6.Items(3).ToString)
                   T.TextBox122.Text = "Q/"
                   T.Button87.PerformClick()
                   Assert.True(Detto("Invio Comando a stampante non riuscito! Codice: 6"))
                   Assert.Equal("CODICE: 6", T.ListBox6.Items(4).ToString)
                   FileScelto = comandi
                   T.Button86.PerformClick()
                   Assert.Equal(comandi, T.TextBox123.Text)
                   Messaggi.Clear()
                   T.Button88.PerformClick()
                   Assert.True(Detto("Invio file alla stampante eseguito con successo"))
                   Assert.Equal("78", Campo(SF20("B/41/"), 1))
                   Assert.Equal("77", Campo(SF20("B/40/"), 1))
                   FileScelto = registro
                   T.Button16.PerformClick()
                   ' The saved log must match the list line by line, with each item trimmed.
                   Assert.Equal(T.ListBox6.Items.Cast(Of Object).Select(Function(x) x.ToString.Trim), File.ReadAllLines(registro))
               End Sub)
    End Sub

    <Fact>
    Public Sub Aggiornamento_firmware_rifiutato_sotto_G100_130_e_aperto_da_Hydra_F066()
        Apri("new")
        Esegui(Sub()
                   ' On the new firmware the version is below the limit, so no update window may
                   ' open.
                   T.Button411.PerformClick()              ' OV01.11G della sostitutiva
                   Assert.True(Detto("inferiori alla versione G100.130"))
                   Assert.False(Application.OpenForms.OfType(Of AggiornamentoFW).Any)
               End Sub)
        Chiudi()
        Apri("old")                                     ' Hydra F069.30
        ' Button411 gira finché la sua finestra è aperta: lo si preme a parte e si guarda con brevi Esegui.
        Esegui(Sub() T.BeginInvoke(New Action(Sub() T.Button411.PerformClick())))
        Assert.True(Finche(Function() Application.OpenForms.OfType(Of AggiornamentoFW).Any(Function(f) f.Visible) AndAlso Not T.Visible))
        Esegui(Sub()
                   Assert.True(Detto("per accedere all'aggiornamento o alla migrazione del FW"))        ' dopo ?/
                   Dim a = Global.telreRio.My.MyProject.Forms.AggiornamentoFW
                   ' The label must show the VersioneFW that Apri set for the old firmware.
                   Assert.Equal("Versione FW: F069.30", a.Label3.Text)
                   a.Button3.PerformClick()
               End Sub)
        Assert.True(Finche(Function() T.Visible))
        ' The reply shows that the Tecnico can reach the printer again after the update window
        ' closes.
        Esegui(Sub() Assert.StartsWith("00", SF20("t/")))  ' il Tecnico ha riaperto il suo collegamento
    End Sub

    <Fact>
    Public Sub Abilitazioni_dei_tasti_di_Main_salvate_e_mostrate_da_Main()
        ' The first pass checks only CheckBox1, and Main must then disable Button201 while
        ' Button202 stays enabled. The second pass must find CheckBox1 still checked from that
        ' save. It then clears every box, leaving Main with all its keys enabled for the other
        ' tests.
        For Each disattiva In {True, False}
            Apri()
            Esegui(Sub()
                       T.Button412.PerformClick()
                       Dim caselle = {T.CheckBox1, T.CheckBox2, T.CheckBox3, T.CheckBox4, T.CheckBox5, T.CheckBox6, T.CheckBox7, T.CheckBox8, T.CheckBox9, T.CheckBox10, T.CheckBox11, T.CheckBox12}
                       If Not disattiva Then Assert.True(T.CheckBox1.Checked)     ' riletta da TecnicoAttiva
                       For Each c In caselle
                           c.Checked = disattiva AndAlso c Is T.CheckBox1
                       Next
                       T.Button12.PerformClick()
                       Assert.True(Detto("salvataggio delle abilitazioni") AndAlso Not T.Panel305.Visible)
                   End Sub)
            Chiudi()
            Esegui(Sub() Assert.True(M.Button201.Enabled = Not disattiva AndAlso M.Button202.Enabled))
        Next
    End Sub

    <Fact>
    Public Sub Nuova_password_vale_al_prossimo_accesso_e_se_diversa_e_rifiutata()
        Dim vecchia = PassTecnico
        Apri()
        Esegui(Sub()
                   T.Button413.PerformClick()
                   T.TextBox3.Text = "tec413"
                   T.TextBox4.Text = "altra"
                   T.Button15.PerformClick()
                   ' Different entries must be refused and the panel must stay open. Matching ones
                   ' close it.
                   Assert.True(Detto("devono essere uguali") AndAlso T.Panel306.Visible)
                   T.TextBox4.Text = "tec413"
                   T.Button15.PerformClick()
                   Assert.False(T.Panel306.Visible)
               End Sub)
        Chiudi()
        Try
            Esegui(Sub()
                       Premi212()
                       Assert.True(M.Panel222.Visible)
                       ' A wrong password is tried first, then the new one, which must open the
                       ' Tecnico.
                       M.TextBox801.Text = vecchia & " x"
                       M.Button802.PerformClick()
                       Assert.True(Detto("Password non corretta"))
                       M.TextBox801.Text = "tec413"
                       M.Button802.PerformClick()
                       Assert.True(Attendi(Function() Aperto() AndAlso T.Visible))
                   End Sub)
        Finally
            ' If the password changed, it is set back through the Tecnico that is still open. The
            ' final Assert proves it was restored before other tests try the old one.
            If PassTecnico <> vecchia Then
                Esegui(Sub()
                           If Not Aperto() Then Return
                           T.Button413.PerformClick()
                           T.TextBox3.Text = vecchia
                           T.TextBox4.Text = vecchia
                           T.Button15.PerformClick()
                       End Sub)
            End If
        End Try
        Assert.Equal(vecchia, PassTecnico)
    End Sub

    <Fact>
    Public Sub Cloud_sync_letto_cambiato_e_riletto()
        Apri()
        Esegui(Sub()
                   T.Button415.PerformClick()
                   ' Changing the state before it has been read must be refused.
                   T.Button24.PerformClick()
                   Assert.True(Detto("Acquisire prima lo stato del Cloud SYNC"))
                   T.Button23.PerformClick()
                   Dim prima = T.Label32.Text
                   Assert.StartsWith("Stato del Cloud SYNC su RT:", prima)
                   ' Each pass flips the "(valore 1)" state and reads it again. After two passes
                   ' the label must be back to the one read at the start.
                   For Each volta In {1, 2}
                       Dim attivo = T.Label32.Text.Contains("(valore 1)")
                       T.Button24.PerformClick()
                       T.Button23.PerformClick()
                       Assert.Equal(Not attivo, T.Label32.Text.Contains("(valore 1)"))
                   Next
                   Assert.Equal(prima, T.Label32.Text)
                   T.Button22.PerformClick()
                   Assert.False(T.Panel308.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub Endpoint_dei_corrispettivi_cambiato_e_riletto_su_firmware_nuovo_e_vecchio()
        For Each fw In {"new", "old"}
            Apri(fw)
            Esegui(Sub()
                       If fw = "new" Then
                           T.Button416.PerformClick()      ' OV01.11G della sostitutiva: serve una G100 oltre la 106
                           Assert.True(Detto("Funzione non disponibile") AndAlso Not T.Panel314.Visible)
                           ' VersioneFW is raised only on the test's side, which enables the
                           ' function on the second press. Chiudi later sets it back to
                           ' "OV01.11G".
                           VersioneFW = "G100.107"
                       End If
                       T.Button416.PerformClick()
                       Assert.True(T.Panel314.Visible)
                       Dim sanita = T.RadioButton4.Checked
                       Messaggi.Clear()
                       ' Confirming without changing the radio buttons must report that no change
                       ' is needed.
                       T.Button25.PerformClick()
                       Assert.True(Detto("Nessuna modifica è richiesta"))
                       ' Each pass selects the other endpoint, sends it and reopens the panel,
                       ' which must show the choice read back. Two passes restore the starting
                       ' endpoint.
                       For Each volta In {1, 2}
                           Dim altro = If(T.RadioButton4.Checked, T.RadioButton3, T.RadioButton4)
                           altro.Checked = True
                           Messaggi.Clear()
                           T.Button25.PerformClick()
                           Assert.True(Detto("cambio endpoint per trasmissione corrispettivi eseguita con successo"))
                           T.Button416.PerformClick()
                           Assert.True(altro.Checked)
                       Next
                       Assert.Equal(sanita, T.RadioButton4.Checked)
                   End Sub)
            Chiudi()
        Next
    End Sub

    <Fact>
    Public Sub Tastiera_del_display_spenta_sul_firmware_nuovo_e_usabile_sul_vecchio()
        Apri("new")
        ' On the new firmware the display-key group is hidden; on the old one it is both visible
        ' and enabled.
        Esegui(Sub() Assert.False(T.GroupBox11.Visible))
        Chiudi()
        Apri("old")
        Esegui(Sub()
                   Assert.True(T.GroupBox11.Visible AndAlso T.GroupBox11.Enabled)
                   ' I tasti non hanno risposta visibile: nessun errore e il pannello resta libero.
                   For Each tasto In {T.Button90, T.Button91, T.Button112, T.Button95, T.Button96, T.Button97, T.Button98, T.Button99, T.Button100, T.Button101, T.Button102}
                       tasto.PerformClick()
                   Next
                   Assert.Empty(Messaggi)
                   Assert.StartsWith("00", SF20("t/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Stampante_che_non_risponde_segnalata_poi_di_nuovo_raggiunta()
        Dim attesa = TimeoutRisposta
        Apri()
        Try
            TimeoutRisposta = 2000                      ' 60 s in bravoRix.ini: il primo invio a stampante spenta attende tanto
            ' With the printer stopped, the display message must fail. The console must then show
            ' "Nessuna" in place of a reply and report that t/ was not sent.
            FermaStampante()
            Esegui(Sub()
                       T.Button407.PerformClick()
                       Assert.True(Detto("Invio avviso a display non riuscito"))
                       Assert.Equal("Nessuna", SF20("t/"))
                       Assert.True(Detto("Invio Comando t/ a stampante non riuscito"))
                       AvviaStampante("new")
                       AttendiStampante()
                       Assert.StartsWith("00", SF20("t/"))
                   End Sub)
        Finally
            ' The timeout and the printer are restored even if an assertion fails, so the
            ' following tests find a working printer.
            TimeoutRisposta = attesa
            AvviaStampante("new")
            AttendiStampante()
        End Try
    End Sub

End Class
