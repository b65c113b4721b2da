' La finestra principale: un test per lavoro, attraverso il codice di Main (istanza predefinita,
' collegata via TCP alla stampante sostitutiva), poi i rami e gli errori su cui i lavori poggiano.
Imports System.Reflection
Imports System.Threading
Imports telreRio

Public Class MainTests

    ''' <summary>
    ''' Returns Main's default instance from My.Forms. That instance belongs to the window thread,
    ''' so every test reads M and its controls only inside Esegui.
    ''' </summary>
    Private Shared ReadOnly Property M As Main
        Get
            Return Global.telreRio.My.MyProject.Forms.Main
        End Get
    End Property
    ''' <summary>
    ''' The folder whose files Main prints. Servi drops files here, and the panels test compares
    ''' TextBox90 against this path.
    ''' </summary>
    Private Shared ReadOnly Stampa As String = Path.Combine(Cartella, "Cartella_Stampa")
    ''' <summary>
    ''' Where Main writes Response_&lt;name&gt;.xml, Scontrino.OK, Errore.LOG and the daily FPID
    ''' log. The helpers below read them back from here.
    ''' </summary>
    Private Shared ReadOnly Log As String = Path.Combine(Cartella, "Cartella_LOG")

    ''' <summary>
    ''' Main mostrato e collegato via TCP alla sostitutiva col firmware nuovo, qualunque test sia girato prima. Se la
    ''' sostitutiva è ripartita (AvviaStampante attende 1,5 s) o Main ha letto il vecchio firmware (i tasti si abilitano
    ''' solo alla prima lettura), Main chiude servizi e collegamento e la rilegge come all'avvio.
    ''' </summary>
    Private Shared Sub Pronto()
        ' Timed so that a restart of the printer process can be detected. A printer that was
        ' already running returns at once, while a restart holds AvviaStampante for about 1.5 s.
        Dim t = Date.Now
        AvviaStampante()
        ' Any call longer than one second counts as a restart. Main's TCP link may then point at a
        ' dead socket and must be rebuilt.
        Dim ripartita = (Date.Now - t).TotalSeconds > 1
        Esegui(Sub()
                   ' On first use Main has never been shown. bravoRix.ini is written with
                   ' communication type 3 (the value later asserted through CommType) before Show,
                   ' so the initial read picks it up.
                   If Not M.Visible Then
                       ScriviIni(3) : M.Show()
                   ElseIf ripartita OrElse Not ModelloNewFW OrElse Not M.Button215.Enabled OrElse Not ImportaAttivo Then
                       FermaMain() : RileggiStampante()
                   End If
                   ' Runs in both branches, so every test starts only once the full connection
                   ' state has been reached.
                   Collegato()
               End Sub)
        ' Messaggi is emptied so assertions on Messaggi.Last see only this test's messages.
        ' Risposta is set back to Yes because a previous test may have changed the answer given to
        ' questions.
        Messaggi.Clear() : Risposta = MsgBoxResult.Yes
    End Sub
    ''' <summary>
    ''' Connected means all five at once, within 60 s: the TCP flag, initial data requested and no
    ''' longer in progress (private fields read through Campo), the new firmware, and Importa
    ''' active.
    ''' </summary>
    Private Shared Sub Collegato()
        Assert.True(Attendi(Function() StampanteConnessa AndAlso CBool(Campo("RichiestaDatiIniziali")) AndAlso Not CBool(Campo("RichiestaDatiInCorso")) AndAlso
                                ModelloNewFW AndAlso ImportaAttivo, 60), "Main non collegato")
    End Sub

    ''' <summary>Preme il tasto finché la condizione è vera: Main ignora i tasti mentre cerca un file da stampare.</summary>
    Private Shared Sub Premi(tasto As Control, fatto As Func(Of Boolean))
        ' The condition is checked before each click, so no extra click is sent once the panel or
        ' window is already showing. The cast to IButtonControl lets PictureBox-free callers pass
        ' any button. The assertion message is the control's name.
        Assert.True(Attendi(Function()
                                If Not fatto() Then CType(tasto, IButtonControl).PerformClick()
                                Return fatto()
                            End Function, 10), tasto.Name)
    End Sub

    ''' <summary>
    ''' Reads a private instance field of Main by reflection and returns it boxed, so callers
    ''' convert with CBool, CDate or CStr. A misspelt name makes GetField return Nothing and the
    ''' call throws.
    ''' </summary>
    Private Shared Function Campo(nome As String) As Object
        Return GetType(Main).GetField(nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(M)
    End Function
    ''' <summary>
    ''' Invokes a private parameterless Main method, such as LoadParametri, on the default instance.
    ''' It runs on whatever thread calls it, so the tests call it inside Esegui.
    ''' </summary>
    Private Shared Sub Chiama(nome As String)
        GetType(Main).GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(M, Nothing)
    End Sub

    ''' <summary>Mette un file nella cartella servita (dal thread delle finestre) e attende che Main lo abbia servito.</summary>
    Private Shared Sub Servi(nome As String, ParamArray righe() As String)
        ' The response name is derived from the file name without its extension. For example,
        ' mt_vendita.txt is answered in Log as Response_mt_vendita.xml.
        Dim f = Path.Combine(Stampa, nome)
        ' Deletes the three result files first, so a later assertion cannot pass on output left
        ' behind by an earlier run.
        For Each v In {Path.Combine(Log, "Response_" & Path.GetFileNameWithoutExtension(nome) & ".xml"), Path.Combine(Log, "Scontrino.OK"), Path.Combine(Log, "Errore.LOG")}
            File.Delete(v)
        Next
        ' Lines are joined with CRLF and end with a trailing CRLF, so the last line is terminated
        ' like the others.
        File.WriteAllText(f, String.Join(vbCrLf, righe) & vbCrLf)
        ' A file counts as served only when three things hold: it is gone, no file with the same
        ' name and an .apes extension exists, and Main's FileInStampa flag is false. The wait
        ' lasts up to 60 s.
        Assert.True(Attendi(Function() Not File.Exists(f) AndAlso Not File.Exists(Path.ChangeExtension(f, ".apes")) AndAlso Not CBool(Campo("FileInStampa")), 60), "file non servito: " & nome)
    End Sub
    ''' <summary>
    ''' Takes the name without extension, matching the Response_&lt;name&gt;.xml that Servi cleared.
    ''' </summary>
    Private Shared Function Response(nome As String) As String
        Return File.ReadAllText(Path.Combine(Log, "Response_" & nome & ".xml"))
    End Function
    ''' <summary>
    ''' The file name uses today's date as yyyyMMdd. The test therefore reads whatever log Main is
    ''' writing on the current day.
    ''' </summary>
    Private Shared Function LogDelGiorno() As String
        Return File.ReadAllText(Path.Combine(Log, "FPID " & Date.Today.ToString("yyyyMMdd") & ".log"))
    End Function

    ' ---------------------------------------------------------------- server di stampa e righe speciali

    <Fact>
    Public Sub Server_di_stampa_stampa_il_file_riga_per_riga()
        Pronto()
        Esegui(Sub()
                   ' One sale line followed by a closing line with payment 1. This is the minimal
                   ' receipt that the other tests reuse.
                   Servi("mt_vendita.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")
                   Assert.Contains("<ESITO>OK</ESITO>", Response("mt_vendita"))
                   Assert.True(File.Exists(Path.Combine(Log, "Scontrino.OK")))
                   ' The monitor list ListBox4 must mention the served file name.
                   Assert.Contains(M.ListBox4.Items.Cast(Of Object), Function(x) x.ToString.Contains("mt_vendita"))
                   ' la chiusura senza "/" finale: il programma lo aggiunge, il numero del pagamento si legge lo stesso
                   Servi("mt_vendita5.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1")
                   Assert.Contains("<ESITO>OK</ESITO>", Response("mt_vendita5"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Riga_errata_da_il_codice_della_stampante_nella_risposta()
        Pronto()
        Esegui(Sub()
                   ' The line is the valid sale except for its seventh field. The printer rejects
                   ' it with exception 08, and the response echoes the offending line.
                   Servi("mt_errata.txt", "3/S/ACQUA//1/1.50/45////0/")
                   Dim xml = Response("mt_errata")
                   Assert.Contains("<ESITO>NON OK</ESITO>", xml)
                   Assert.Contains("<REPLY_ECCEZIONE>08", xml)
                   Assert.Contains("3/S/ACQUA//1/1.50/45////0/", xml)
               End Sub)
    End Sub

    <Fact>
    Public Sub REPRINT_ristampa_l_ultimo_scontrino()
        Pronto()
        Esegui(Sub()
                   ' A sale comes first so that a last receipt exists for REPRINT:US: to reprint.
                   Servi("mt_vendita2.txt", "3/S/PANE//1/2.00/1////0/", "5/1/0////PC//")
                   Servi("mt_reprint.txt", "REPRINT:US:")
                   Assert.Contains("Ristampa Ultimo Scontrino eseguita con successo per comando REPRINT:US:", LogDelGiorno())
               End Sub)
    End Sub

    <Fact>
    Public Sub SAVEDOC_salva_scontrino_in_testo_corrispettivi_XML_e_PDF()
        Pronto()
        Esegui(Sub()
                   Dim d = Path.Combine(Log, "savedoc")
                   ' The folder is recreated empty, so each existence check below can only see
                   ' files written by this test.
                   If Directory.Exists(d) Then Directory.Delete(d, True)
                   Directory.CreateDirectory(d)
                   Servi("mt_vendita3.txt", "3/S/LATTE//1/1.20/1////0/", "5/1/0////PC//")
                   ' The SAVEDOC target is a path followed by | and the document selector. US:
                   ' saves the last receipt as text.
                   Servi("mt_txt.txt", "SAVEDOC:" & d & "/ultimo.txt|US:")
                   Assert.Contains("LATTE", File.ReadAllText(Path.Combine(d, "ultimo.txt")))
                   Servi("mt_corr.txt", "SAVEDOC:" & d & "/corr.xml|CORRISPETTIVI:CHIUSURA 1:")
                   ' From the base name corr.xml the program writes corr_Trasmissione_OK.XML and
                   ' corr_Esito.XML beside it. These are the names asserted here.
                   Assert.Contains("<Progressivo>1</Progressivo>", File.ReadAllText(Path.Combine(d, "corr_Trasmissione_OK.XML")))
                   Assert.Contains("<Esito>AC</Esito>", File.ReadAllText(Path.Combine(d, "corr_Esito.XML")))
                   Servi("mt_corr3.txt", "SAVEDOC:" & d & "/corr3.xml|CORRISPETTIVI:CHIUSURA 3:")
                   ' For closing 3 only the _Non_Trasmesso variant is expected, built from the
                   ' base name corr3.
                   Assert.True(File.Exists(Path.Combine(d, "corr3_Non_Trasmesso.XML")))
                   ' The DEMA form takes the PDF path and two further |-separated fields. Only the
                   ' %PDF header is checked.
                   Servi("mt_dema.txt", "SAVEDOC:DEMA:" & d & "/dema.pdf|1|1|")
                   Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(d, "dema.pdf")))
               End Sub)
    End Sub

    <Fact>
    Public Sub READINFO_scrive_il_file_di_informazioni()
        Pronto()
        Esegui(Sub()
                   ' READINFO:C; is followed by the output path and a closing semicolon. Success
                   ' is shown by the serial number in the file and by no READINFO_ERROR.TXT.
                   Servi("mt_info.txt", "READINFO:C;" & Log & "\info.txt;")
                   Dim testo = File.ReadAllText(Path.Combine(Log, "info.txt"))
                   Assert.Contains(Matricola, testo)
                   Assert.False(File.Exists(Path.Combine(Log, "READINFO_ERROR.TXT")))
               End Sub)
    End Sub

    <Fact>
    Public Sub T09X_scrive_il_file_FMN_con_le_quattro_letture()
        Pronto()
        Esegui(Sub()
                   ' The FMN name is the serial number, today's yyyyMMdd and .FMN. It is deleted
                   ' first so the read below sees fresh output.
                   Dim fmn = Path.Combine(Log, Matricola & Date.Today.ToString("yyyyMMdd") & ".FMN")
                   File.Delete(fmn)
                   Servi("mt_t09x.txt", "t09X")
                   Dim testo = File.ReadAllText(fmn)
                   ' One tag for each of the four reads requested by t09X.
                   For Each t In {"<t>", "<0>", "<9>", "<X>"}
                       Assert.Contains(t, testo)
                   Next
                   Assert.Contains("<ESITO>OK</ESITO>", Response("mt_t09x"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Righe_speciali_errate_sono_rifiutate_con_il_loro_errore()
        Pronto()
        Esegui(Sub()
                   ' Each malformed line is served on its own file. The three errors are then
                   ' looked up together in the daily log.
                   Servi("mt_e1.txt", "REPRINT:XX:")
                   ' The folder manca does not exist under Log, so the save path is rejected.
                   Servi("mt_e2.txt", "SAVEDOC:" & Log & "/manca/c.xml|CORRISPETTIVI:CHIUSURA 1:")
                   ' Closing 99 is not found on the printer, which produces the NON TROVATO
                   ' message.
                   Servi("mt_e3.txt", "SAVEDOC:" & Log & "/c.xml|CORRISPETTIVI:CHIUSURA 99:")
                   Dim l = LogDelGiorno()
                   Assert.Contains("Struttura Errata Comando REPRINT:XX:", l)
                   Assert.Contains("Path di salvataggio del file XML non esistente", l)
                   Assert.Contains("Azzeramento NON TROVATO!", l)
                   ' The same READINFO form as the success test but with a .doc target. Here the
                   ' error file must appear.
                   Servi("mt_e4.txt", "READINFO:C;" & Log & "\info.doc;")
                   Assert.True(File.Exists(Path.Combine(Log, "READINFO_ERROR.TXT")))
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- periodo inattivo

    <Fact>
    Public Sub Stampante_spenta_icona_rossa_poi_periodo_inattivo_visto_al_collegamento_e_chiuso_con_virgola_11()
        Pronto()
        ' With the printer stopped, Main loses the TCP link and must show the red icon state
        ' through the tooltip.
        FermaStampante()
        Esegui(Sub()
                   Assert.True(Attendi(Function() Not StampanteConnessa AndAlso M.ToolTip1.GetToolTip(M.PictureBox9) = "STAMPANTE NON IN LINEA", 60), "icona rossa non mostrata")
                   Assert.Contains(M.ListBox4.Items.Cast(Of Object), Function(x) x.ToString.Contains("Stampante non connessa via TCPIP"))
               End Sub)
        ' The printer executable built under the repository root, started again below with
        ' --inattiva on the same port Main uses.
        Dim exe = Path.Combine(Radice, "stubs", "StampanteRT", "bin", "Debug", "net48", "StampanteRT.exe")
        ' Standard output is redirected and read asynchronously so the child never blocks on a
        ' full pipe.
        Dim inattiva = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --porta " & Ambiente.Porta & " --inattiva") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        inattiva.BeginOutputReadLine()
        Try
            Esegui(Sub()
                       ' Main perde la stampante, si ricollega, vede il bit 08 e chiede (Sì) la chiusura
                       Assert.True(Attendi(Function() Messaggi.Any(Function(x) x.Contains("PERIODO INATTIVO")), 40), "periodo inattivo non visto")
                       Assert.True(Attendi(Function() M.Label223.Text.StartsWith("Attesa Chiusura Fiscale"), 10), "nessuna chiusura")
                       ' Once the closing is done, the panel is hidden and Timer_Check runs again.
                       Assert.True(Attendi(Function() Not M.Panel24.Visible AndAlso M.Timer_Check.Enabled, 15))
                       ' The last monitor entry must be the reconnection message.
                       Assert.Contains("Stampante connessa via TCPIP", M.ListBox4.Items(M.ListBox4.Items.Count - 1).ToString)
                       Collegato()    ' dopo la chiusura Main rilegge i dati iniziali
                       Assert.Equal("STAMPANTE IN LINEA", M.ToolTip1.GetToolTip(M.PictureBox9))
                   End Sub)
        Finally
            ' Kill and then WaitForExit, so the port is free before Pronto starts the normal
            ' printer. Pronto's timing then sees a restart and reconnects Main.
            inattiva.Kill()
            inattiva.WaitForExit()
        End Try
        Pronto()
    End Sub

    ' ---------------------------------------------------------------- lettura di bravoRix.ini all'avvio

    <Fact>
    Public Sub Ini_valori_letti_valore_errato_riscrive_i_predefiniti_e_flag_periodo_inattivo()
        Pronto()
        Esegui(Sub()
                   ' bravoRix_PI.ini is only a flag file: its presence, even when empty, turns on
                   ' the inactive-period check.
                   Dim ini = Path.Combine(Cartella, "bravoRix.ini"), pi = Path.Combine(Cartella, "bravoRix_PI.ini")
                   ' The original ini text and Modello are kept so the Finally blocks can restore
                   ' both after LoadParametri has changed them.
                   Dim originale = File.ReadAllText(ini), modelloRT = Modello
                   Try
                       ' Replace needs the exact original substrings. If they are missing, nothing
                       ' changes and the asserts on TimeoutRisposta and FileRicerca fail.
                       File.WriteAllText(ini, originale.Replace("TimeoutRisposta=60000", "TimeoutRisposta=5000").Replace("ServerFile=*.txt", "ServerFile=prova*.prn"))
                       File.WriteAllText(pi, "")
                       Chiama("LoadParametri")
                       Assert.Equal(5000L, TimeoutRisposta)
                       Assert.Equal("PROVA*.PRN", CStr(Campo("FileRicerca")).ToUpper)
                       ' CheckBox256 reflects the presence of the PI flag file.
                       Assert.True(M.CheckBox256.Checked)
                       ' "SN" in un'intestazione non è la riga della matricola
                       File.WriteAllText(ini, originale.Replace("Head1=" & vbCrLf, "Head1=BAR ROSSI SNC" & vbCrLf))
                       Chiama("LoadParametri")
                       ' The header line survives LoadParametri unchanged, so the SN inside it was
                       ' not taken for the serial-number line.
                       Assert.Contains("Head1=BAR ROSSI SNC", File.ReadAllText(ini))
                       ' Port 70000 is outside the TCP port range. LoadParametri rewrites the
                       ' defaults, turning the server off and setting CommType to 1.
                       File.WriteAllText(ini, originale.Replace("IPPort=" & Porta, "IPPort=70000"))
                       Chiama("LoadParametri")
                       Assert.Contains("ServerStato=Off", File.ReadAllText(ini))
                       Assert.Equal(1, CommType)
                   Finally
                       File.WriteAllText(ini, originale)
                       Chiama("LoadParametri")
                       Modello = modelloRT
                   End Try
                   ' After restoring the original ini, communication type 3 is read again.
                   Assert.Equal(3, CommType)
                   ' con bravoRix_PI.ini il controllo del periodo inattivo (?/) precede la stampa
                   Try
                       ' With the flag file present, a full sale still ends OK.
                       Servi("mt_pi.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")
                       Assert.Contains("<ESITO>OK</ESITO>", Response("mt_pi"))
                   Finally
                       File.Delete(pi)
                       Chiama("LoadParametri")
                       Modello = modelloRT
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Controllo_del_periodo_inattivo_prima_del_lavoro_vecchio_firmware_su_TCP_DCR_incornicia_t()
        Pronto()
        Dim pi = Path.Combine(Cartella, "bravoRix_PI.ini")
        ' Main is stopped before the printer restarts with the old firmware, so it does not keep a
        ' link to the replaced process.
        Esegui(AddressOf FermaMain)
        AvviaStampante("old")
        Try
            Esegui(Sub()
                       ' Main rilegge bravoRix.ini (TCP_DCR) e la stampante attraverso il tramite, che annota i comandi
                       ScriviIni(4) : File.WriteAllText(pi, "")
                       Chiama("LoadParametri")
                       ' Main's traffic is sent through the relay port, so each command ends up in
                       ' Comandi.
                       PortaUDP = PortaTramite()
                       ' chiude il collegamento diretto che Timer_Check può aver riaperto mentre la sostitutiva ripartiva
                       FermaMain()
                       RileggiStampante()
                       ' The same connection test as Collegato, except that the old firmware is
                       ' required.
                       Assert.True(Attendi(Function() StampanteConnessa AndAlso CBool(Campo("RichiestaDatiIniziali")) AndAlso Not CBool(Campo("RichiestaDatiInCorso")) AndAlso
                                               Not ModelloNewFW AndAlso ImportaAttivo, 60), "Main non collegato")
                       Assert.Equal(4, CommType)
                       ' Comandi is locked because the relay fills it from its own thread.
                       ' Clearing it leaves only this job's commands.
                       SyncLock Comandi
                           Comandi.Clear()
                       End SyncLock
                       Servi("mt_dcr.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")
                       Assert.Contains("<ESITO>OK</ESITO>", Response("mt_dcr"))
                       SyncLock Comandi
                           ' At least one command starts with Chr(2) and, after that byte and any
                           ' leading slashes, begins with t/. This shows the t command is framed.
                           Assert.Contains(Comandi, Function(c) c.StartsWith(Chr(2)) AndAlso c.Substring(1).TrimStart("/"c).StartsWith("t/"))
                           ' No command has an unframed t/, so every t was sent inside a frame.
                           Assert.DoesNotContain(Comandi, Function(c) c.TrimStart("/"c).StartsWith("t/"))
                       End SyncLock
                   End Sub)
        Finally
            ' Removes the flag and writes type 3 back. The Pronto that follows sees the old
            ' firmware and rereads the printer.
            File.Delete(pi)
            Esegui(Sub()
                       FermaMain()
                       ScriviIni(3)
                       Chiama("LoadParametri")
                   End Sub)
        End Try
        Pronto()
    End Sub

    ' ---------------------------------------------------------------- pannelli e tasti della finestra

    <Fact>
    Public Sub Pannelli_impostazioni_mostrano_i_valori_di_bravoRix_ini()
        Pronto()
        Esegui(Sub()
                   M.Button201.PerformClick()
                   Assert.True(M.Panel211.Visible)
                   Assert.True(M.RadioButton101.Checked)
                   M.Button203.PerformClick()
                   Assert.True(M.Panel212.Visible)
                   Assert.Equal({127D, 0D, 0D, 1D, CDec(Porta)}, {M.NumericUpDown6.Value, M.NumericUpDown7.Value, M.NumericUpDown8.Value, M.NumericUpDown10.Value, M.NumericUpDown11.Value})
                   M.Button204.PerformClick()
                   Assert.True(M.Panel213.Visible)
                   Assert.Equal(Stampa, M.TextBox90.Text)
                   ' Compared upper-cased, so any case of txt in the ini passes.
                   Assert.Equal("TXT", M.TextBox92.Text.ToUpper)
                   M.Button205.PerformClick()
                   Assert.True(M.Panel214.Visible)
                   Assert.True(M.CheckBox93.Checked AndAlso M.CheckBox95.Checked AndAlso M.CheckBox96.Checked AndAlso M.CheckBox97.Checked)
                   Assert.False(M.CheckBox98.Checked)
                   M.Button206.PerformClick()
                   Assert.True(M.Panel215.Visible)
                   ' Opening Panel215 hides Panel214, so only one settings panel is shown at a
                   ' time.
                   Assert.False(M.Panel214.Visible)
                   Assert.False(M.CheckBox102.Checked)
               End Sub)
    End Sub

    <Fact>
    Public Sub Info_stampante_mostra_i_dati_della_stampante()
        Pronto()
        Esegui(Sub()
                   ' Premi is used because Main ignores the button while it scans the print
                   ' folder.
                   Premi(M.Button202, Function() M.Panel216.Visible)
                   Assert.Equal({Modello, Matricola, VersioneFW}, {M.Label4.Text, M.Label5.Text, M.Label6.Text})
                   Assert.Equal("MEMORIA FISCALE COLLEGATA", M.Label30.Text)
                   ' The used-count label must be a positive number with no leading zero, followed
                   ' by DI 2200.
                   Assert.Matches("^[1-9][0-9]* DI 2200$", M.Label28.Text)
                   M.Button1.PerformClick()
                   Assert.False(M.Panel216.Visible)
                   ' After the panel closes, the print server must be active again within 5 s.
                   Assert.True(Attendi(Function() ImportaAttivo, 5))
               End Sub)
    End Sub

    <Fact>
    Public Sub Audio_si_no_crea_e_toglie_BLOCCAAUDIO_ini()
        Pronto()
        Esegui(Sub()
                   ' The test works from either starting state and must leave the file as it found
                   ' it.
                   Dim f = Path.Combine(Cartella, "BLOCCAAUDIO.ini"), prima = File.Exists(f)
                   Clic(M.PictureBox5)
                   Assert.NotEqual(prima, File.Exists(f))
                   ' The BloccaAudio flag must mirror the file's existence after each click.
                   Assert.Equal(File.Exists(f), BloccaAudio)
                   Clic(M.PictureBox5)
                   Assert.Equal(prima, File.Exists(f))
               End Sub)
    End Sub

    <Fact>
    Public Sub Fumetti_si_no_crea_e_toglie_BLOCCAFUMETTO_ini()
        Pronto()
        Esegui(Sub()
                   Dim f = Path.Combine(Cartella, "BLOCCAFUMETTO.ini"), prima = File.Exists(f)
                   Clic(M.PictureBox44)
                   Assert.NotEqual(prima, File.Exists(f))
                   Assert.Equal(Not prima, BloccaFumetto)
                   ' il lavoratore dei fumetti si ferma solo al giro seguente: l'utente riclicca dopo
                   Assert.True(Attendi(Function() Not M.DaiFumetto.IsBusy, 5))
                   Clic(M.PictureBox44)
                   Assert.Equal(prima, File.Exists(f))
                   Assert.Equal(prima, BloccaFumetto)
               End Sub)
    End Sub

    <Fact>
    Public Sub Monitor_salvato_su_file_poi_svuotato()
        Pronto()
        Dim nome = Path.Combine(Cartella, "mt_monitor.txt")
        File.Delete(nome)
        Esegui(Sub()
                   ' Waits for at least one monitor entry so the saved file has content to
                   ' compare.
                   Assert.True(Attendi(Function() M.ListBox1.Items.Count > 0, 10))
                   ' A trimmed snapshot taken before saving, to compare with the file.
                   Dim righe = M.ListBox1.Items.Cast(Of Object).Select(Function(x) x.ToString.Trim).ToList()
                   ' Presets the save dialog's file name so Button132 writes there without asking.
                   Salva(M.SaveFileDialog1, nome)
                   M.Button132.PerformClick()
                   ' Only the first righe.Count lines are compared, since entries added after the
                   ' snapshot may also be saved.
                   Assert.Equal(righe, File.ReadAllLines(nome).Take(righe.Count))
                   M.Button131.PerformClick()
                   Assert.Empty(M.ListBox1.Items)
                   M.Button132.PerformClick()      ' monitor vuoto: avviso e nessun file
                   Assert.Contains("Nessun voce nel Monitor", Messaggi.Last)
               End Sub)
    End Sub

    <Fact>
    Public Sub Tecnico_password_errata_rifiutata_giusta_apre_il_pannello()
        Pronto()
        ' The real password is restored in Finally, whatever the asserts do.
        Dim salvata = PassTecnico
        Esegui(Sub()
                   Dim tecnico = Global.telreRio.My.MyProject.Forms.Tecnico
                   Try
                       PassTecnico = "prova123"
                       ' Forces the password prompt instead of a direct opening.
                       TecnicoLoggato = False
                       Premi(M.Button212, Function() M.Panel222.Visible)
                       M.TextBox801.Text = "sbagliata"
                       M.Button802.PerformClick()
                       Assert.Contains("Password non corretta", Messaggi.Last)
                       Assert.False(tecnico.Visible)
                       M.TextBox801.Text = "prova123"
                       M.Button802.PerformClick()
                       Assert.True(tecnico.Visible)
                       Assert.False(M.Visible)
                       ' Closing Tecnico must bring Main back, which is checked after the Finally.
                       tecnico.Close()
                   Finally
                       PassTecnico = salvata
                       TecnicoLoggato = False
                   End Try
                   Assert.True(M.Visible)
               End Sub)
        ' Opening Tecnico pauses the print server, so Pronto checks that Main is fully connected
        ' again.
        Pronto()
    End Sub

    ' ---------------------------------------------------------------- scontrino elettronico (Button215)

    ''' <summary>Apre il pannello dello scontrino elettronico e invia il codice generato (Button5).</summary>
    Private Shared Function ApriEInvia() As String
        M.Button215.PerformClick()
        Assert.True(M.Panel4.Visible)
        Dim codice = M.TextBox11.Text
        ' The generated code is nine characters of digits and capital letters. It is copied into
        ' TextBox2, which is the one that gets sent.
        Assert.Matches("^[0-9A-Z]{9}$", codice)
        Assert.Equal(codice, M.TextBox2.Text)
        ' Cleared here so callers can inspect only the messages produced by the send.
        Messaggi.Clear()
        M.Button5.PerformClick()
        Return codice
    End Function

    <Fact>
    Public Sub Scontrino_elettronico_invia_il_codice_e_prova_il_browser()
        Pronto()
        Esegui(Sub()
                   ApriEInvia()
                   ' The send succeeds, and the last message is the failed attempt to open the web
                   ' page.
                   Assert.Contains(Messaggi, Function(x) x.Contains("eseguito con successo"))
                   Assert.Contains("Impossibile raggiungere il servizio WEB", Messaggi.Last)
                   Servi("mt_se0.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")   ' lo scontrino che prende il codice
               End Sub)
    End Sub

    <Fact>
    Public Sub Scontrino_elettronico_inserimento_manuale_e_codice_letto()
        Pronto()
        Esegui(Sub()
                   M.Button215.PerformClick()
                   ' The first click switches to manual entry, and the button's text then offers
                   ' the way back.
                   M.Button9.PerformClick()
                   Assert.Equal("INSERIMENTO DA QR CODE", M.Button9.Text)
                   Assert.True(M.TextBox2.Enabled AndAlso M.TextBox11.Enabled)
                   ' Back in QR mode, TextBox2 is locked and holds a newly valid code.
                   M.Button9.PerformClick()
                   Assert.False(M.TextBox2.Enabled)
                   Assert.Matches("^[0-9A-Z]{9}$", M.TextBox2.Text)
                   ' The JSON's ecode fills both code boxes, and the two name fields fill TextBox4
                   ' and TextBox5.
                   M.TextBox1.Text = "{""user"": {""name"": ""MARIO"", ""surname"": ""ROSSI"", ""ecode"": ""U64WN8VYH""}}"
                   Assert.Equal({"U64WN8VYH", "U64WN8VYH", "ROSSI", "MARIO"}, {M.TextBox2.Text, M.TextBox11.Text, M.TextBox4.Text, M.TextBox5.Text})
               End Sub)
    End Sub

    <Fact>
    Public Sub Scontrino_elettronico_PDF_con_QR_code()
        Pronto()
        Dim pdf = Path.Combine(Cartella, "mt_qr.pdf")
        File.Delete(pdf)
        Esegui(Sub()
                   M.Button215.PerformClick()
                   M.TextBox4.Text = "ROSSI" : M.TextBox5.Text = "MARIO"
                   ' Presets the dialog's file name so Button7 writes the PDF to a known path.
                   Salva(M.SaveFileDialog1, pdf)
                   M.Button7.PerformClick()
               End Sub)
        ' Checked after Esegui returns, when the PDF has been written. /Image shows an embedded
        ' image is present.
        Assert.StartsWith("%PDF", File.ReadAllText(pdf))
        Assert.Contains("/Image", File.ReadAllText(pdf))
    End Sub

    <Fact>
    Public Sub Scontrino_elettronico_scarica_il_PDF()
        Pronto()
        Esegui(Sub()
                   ApriEInvia()
                   ' A receipt is printed after the send, so the code has a document to download.
                   Servi("mt_se.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")
                   Messaggi.Clear()
                   M.btnDownloadTicket.PerformClick()
                   Assert.Contains("Download PDF scontrino elettronico eseguito con successo", Messaggi.Last)
                   Dim pdf = CStr(Campo("PathNomeFilePDF"))
                   ' The path is compared with forward slashes. It must sit in
                   ' Scontrini_Elettronici and start with the serial number and an underscore.
                   Assert.StartsWith(Path.Combine(Cartella, "Scontrini_Elettronici", Matricola & "_"), pdf.Replace("\", "/"))
                   Assert.StartsWith("%PDF", File.ReadAllText(pdf))
                   Dim codice = M.TextBox2.Text
                   M.TextBox2.Text = "NONCE0000"    ' codice mai inviato: la stampante risponde 51
                   M.btnDownloadTicket.PerformClick()
                   Assert.Contains("Dati su SD non trovati", Messaggi.Last)
                   ' Un pezzo del PDF rifiutato dalla stampante (attraverso il tramite): lo scarico non riesce.
                   Try
                       ' Main is reconnected through the relay so that the printer's replies can
                       ' be altered.
                       PortaUDP = PortaTramite() : FermaMain() : RileggiStampante() : Collegato()
                       Guasti("*/") = "53/00/00/" : GuastiUnaVolta.Add("*/")
                       M.TextBox2.Text = codice
                       M.btnDownloadTicket.PerformClick()
                       Assert.Contains("Richiesta a RT di lettura del PDF Dello Scontrino Elettronico fallita!", Messaggi.Last)
                   Finally
                       ' Faults are cleared and Main goes back to the direct port, even when an
                       ' assert fails.
                       Guasti.Clear() : PortaUDP = Porta : FermaMain() : RileggiStampante()
                   End Try
                   Collegato()
               End Sub)
    End Sub

    <Fact>
    Public Sub Scontrino_elettronico_scarica_e_invia_per_mail()
        Pronto()
        ' The SMTP port is derived from the test port, so parallel environments do not share it.
        Dim porta = Ambiente.Porta + 30
        ' The key: value format with CRLF that the mail settings file uses.
        File.WriteAllText(Path.Combine(Cartella, "Mail_parametri.ini"), "mittente: cassa@prova.it" & vbCrLf & "username: cassa" & vbCrLf & "password: x" & vbCrLf & "smtp: 127.0.0.1" & vbCrLf & "porta: " & porta & vbCrLf)
        ' Python's debugging SMTP server prints each received message to standard output. -u
        ' disables buffering so lines arrive at once.
        Dim smtp = Process.Start(New ProcessStartInfo("python3", "-u -m smtpd -n -c DebuggingServer 127.0.0.1:" & porta) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim posta As New Text.StringBuilder
        ' Output events come on a pool thread, so the buffer is locked both here and where it is
        ' read.
        AddHandler smtp.OutputDataReceived, Sub(s, a)
                                                SyncLock posta
                                                    posta.AppendLine(a.Data)
                                                End SyncLock
                                            End Sub
        smtp.BeginOutputReadLine()
        ' Gives the server time to start listening before the first send.
        Thread.Sleep(1000)
        Try
            Esegui(Sub()
                       ApriEInvia()
                       Servi("mt_mail.txt", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")
                       M.TextBox3.Text = "cliente@prova.it"
                       Messaggi.Clear()
                       M.Button6.PerformClick()
                       Assert.Contains("eseguito con successo!", Messaggi.Last)
                   End Sub)
            ' Lets the server's printed message arrive before the output is checked.
            Thread.Sleep(500)
            SyncLock posta
                Assert.Contains("cliente@prova.it", posta.ToString)
                Assert.Contains("Scontrino Elettronico", posta.ToString)
                ' The attachment must be a PDF named with the serial-number prefix.
                Assert.Contains("content-type: application/pdf; name=" & Matricola & "_", posta.ToString)
                posta.Clear()
            End SyncLock
            ' Lo stesso file scritto a mano, con i soli LF e senza l'ultimo a capo.
            File.WriteAllText(Path.Combine(Cartella, "Mail_parametri.ini"), "mittente: cassa@prova.it" & vbLf & "username: cassa" & vbLf & "password: x" & vbLf & "smtp: 127.0.0.1" & vbLf & "porta: " & porta)
            ' The LF-only file without a final newline must still produce a successful send.
            Esegui(Sub()
                       M.TextBox3.Text = "altro@prova.it"
                       M.Button6.PerformClick()
                       Assert.Contains("eseguito con successo!", Messaggi.Last)
                   End Sub)
            Thread.Sleep(500)
            SyncLock posta
                Assert.Contains("altro@prova.it", posta.ToString)
            End SyncLock
        Finally
            ' Kill only. The send below then finds no server and must report failure.
            smtp.Kill()
        End Try
        Esegui(Sub()
                   M.Button6.PerformClick()    ' server di posta spento
                   Assert.Contains("non riuscito!", Messaggi.Last)
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- controllo della coda

    <Fact>
    Public Sub Controllo_coda_riavvia_il_server_fermo()
        Pronto()
        Esegui(Sub()
                   ' Timer_Check is disabled and Importa is asked to stop, as if the server had
                   ' halted by itself.
                   M.Timer_Check.Enabled = False
                   lChiudiImporta = True
                   ' Waits until the worker has actually ended before marking it inactive.
                   Assert.True(Attendi(Function() Not M.Importa.IsBusy, 10))
                   ImportaAttivo = False
                   ' CheckCodaServer alone must restart Importa and re-enable the timer within 40
                   ' s.
                   Assert.True(Attendi(Function() ImportaAttivo AndAlso M.Timer_Check.Enabled, 40), "CheckCodaServer non ha riavviato Importa")
               End Sub)
    End Sub

    <Fact>
    Public Sub Controllo_coda_non_riavvia_il_server_pausato_dall_apertura_del_Tecnico()
        Pronto()
        Dim salvata = PassTecnico
        Esegui(Sub()
                   Dim tecnico = Global.telreRio.My.MyProject.Forms.Tecnico
                   Try
                       PassTecnico = "prova123" : TecnicoLoggato = False
                       Premi(M.Button212, Function() M.Panel222.Visible)
                       M.TextBox801.Text = "prova123"
                       ' Mentre Button802 attende che Importa si fermi, CheckCodaServer (interrotto: riparte e controlla subito)
                       ' fa il suo controllo: vede la coda pausata e sposta solo DataOraImporta, senza chiedere il riavvio.
                       Dim segno As New Date(2000, 1, 1)
                       ' Queued on the window thread, so it runs while Button802 waits for Importa
                       ' to stop. The wait ends on the first reaction of CheckCodaServer, or after
                       ' 30 s.
                       M.BeginInvoke(New Action(Sub()
                                                    GetType(Main).GetField("DataOraImporta", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(M, segno)
                                                    M.CheckCodaServer.CancelAsync()
                                                    Attendi(Function() CBool(Campo("RiavviaImporta")) OrElse ImportaAttivo OrElse CDate(Campo("DataOraImporta")) <> segno, 30)
                                                End Sub))
                       M.Button802.PerformClick()
                       Assert.True(tecnico.Visible)
                       ' For 3 s neither Importa nor the timer may come back while Tecnico is
                       ' open.
                       Assert.False(Attendi(Function() ImportaAttivo OrElse M.Timer_Check.Enabled, 3), "server di stampa riavviato col Tecnico aperto")
                       tecnico.Close()
                   Finally
                       PassTecnico = salvata
                       TecnicoLoggato = False
                   End Try
                   ' Closing Tecnico must unpause the queue and restart Importa.
                   Assert.True(Attendi(Function() ImportaAttivo AndAlso Not CBool(Campo("CodaPausata")), 20), "la coda resta pausata")
               End Sub)
        Pronto()
    End Sub

    ' ---------------------------------------------------------------- impostazioni salvate, riavvio, icona e uscita

    ' Il salvataggio delle impostazioni chiude il programma (End), come l'uscita dal menu dell'icona: questi lavori
    ' girano in un processo a parte, lo stesso runner di test in una copia della cartella, una volta per avvio.
    ' I due passi del processo figlio hanno il tratto Processo=figlio e test.sh li esclude dal giro.

    <Fact>
    Public Sub Impostazioni_salvate_riscrivono_bravoRix_ini_e_valgono_al_riavvio()
        ' The copy goes in a sibling folder named figlio and is rebuilt from nothing each time.
        Dim dir = Path.Combine(Path.GetDirectoryName(Cartella), "figlio")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        ' Copies the top-level files plus the ICONE and audio folders. Other subfolders are not
        ' copied.
        For Each f In Directory.GetFiles(Cartella).Concat(Directory.GetFiles(Path.Combine(Cartella, "ICONE"))).Concat(Directory.GetFiles(Path.Combine(Cartella, "audio")))
            ' The relative path is obtained by cutting Cartella and the separator off the front.
            Dim dove = Path.Combine(dir, f.Substring(Cartella.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dove))
            File.Copy(f, dove)
        Next
        ' A separate port keeps the child's printer from clashing with the one used by this
        ' process.
        Dim ini = Path.Combine(dir, "bravoRix.ini"), porta = Ambiente.Porta + 40
        Try
            Figlio(dir, porta, "Figlio_salva_la_modalita_iconizzata")
            ' The first step must have saved iconized mode and the model line before ending.
            Assert.Contains("ServerModalita=Iconized" & vbCrLf, File.ReadAllText(ini))
            Assert.Contains("Modello=Vela SKy" & vbCrLf, File.ReadAllText(ini))
            Figlio(dir, porta, "Figlio_si_riavvia_iconizzato_e_esce_dal_menu")
        Finally
            ' The child's printer is found by its command line with this port and stopped, even
            ' when a step fails.
            Process.Start("pkill", "-f ""StampanteRT.exe --porta " & porta & """").WaitForExit()     ' la sostitutiva del figlio
        End Try
    End Sub

    ''' <summary>Un passo nel processo figlio: deve finire con codice 0 (anche il programma che termina con End dà 0).</summary>
    Private Shared Sub Figlio(dir As String, porta As Integer, passo As String)
        ' Runs the copied test assembly with xunit's console runner: one method, only the child
        ' trait, no parallelism and no shadow copy.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(dir, "xunit.console.exe") & """ """ & Path.Combine(dir, "telreRio.Tests.dll") &
                                        """ -parallel none -noshadow -trait Processo=figlio -method telreRio.Tests.MainTests." & passo) With {
            .UseShellExecute = False, .WorkingDirectory = dir, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' The child receives its printer port through this variable.
        psi.EnvironmentVariables("TEST_PORTA") = porta.ToString
        ' Mono maps file paths without regard to case or separator style.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim uscita As New Text.StringBuilder
        Dim p = Process.Start(psi)
        AddHandler p.OutputDataReceived, Sub(o, a)
                                             SyncLock uscita
                                                 uscita.AppendLine(a.Data)
                                             End SyncLock
                                         End Sub
        ' Standard error is drained and discarded so the child never blocks on a full pipe.
        AddHandler p.ErrorDataReceived, Sub(o, a) Return
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        ' Five minutes at most. The second WaitForExit waits for the end after a Kill and for the
        ' async output to finish.
        If Not p.WaitForExit(300000) Then p.Kill()
        p.WaitForExit()
        SyncLock uscita
            ' A non-zero exit shows the child's captured output in the failure message.
            Assert.True(p.ExitCode = 0, passo & ": " & uscita.ToString)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Primo avvio: Modalità Esecuzione (Button201), Iconizzato, Conferma (Button500): il programma si chiude, anche se
    ''' l'utente lascia aperto il primo messaggio di chiusura oltre un giro del controllo della coda (30 s).
    ''' </summary>
    <Fact, Trait("Processo", "figlio")>
    Public Sub Figlio_salva_la_modalita_iconizzata()
        AvviaStampante()
        ScriviIni(3)
        Esegui(Sub()
                   M.Show()
                   Collegato()
                   Premi(M.Button201, Function() M.Panel211.Visible)
                   M.RadioButton103.Checked = True
                   ' Tarda is 35 so the first closing message stays open longer than the 30 s
                   ' queue-check cycle described above.
                   Tarda = 35
                   M.Button500.PerformClick()
               End Sub)
        ' Reached only if the program did not end, because End finishes the process with code 0
        ' first.
        Assert.True(False, "il salvataggio non ha chiuso il programma")
    End Sub

    ''' <summary>Riavvio: icona col suo menu, Iconizzato riletto, Apri mostra la finestra ed Esci chiude il programma.</summary>
    <Fact, Trait("Processo", "figlio")>
    Public Sub Figlio_si_riavvia_iconizzato_e_esce_dal_menu()
        AvviaStampante()
        Esegui(Sub()
                   M.Show()
                   ' In iconized mode Timer1 hides the window, leaving only the tray icon.
                   Assert.True(Attendi(Function() Not M.Visible, 20), "la finestra non si nasconde nell'icona")     ' Timer1
                   Assert.True(M.NotifyIcon1.Visible)
                   Assert.Same(M.ContextMenuStrip1, M.NotifyIcon1.ContextMenuStrip)
                   M.ApriToolStripMenuItem.PerformClick()
                   Assert.True(M.Visible AndAlso M.WindowState = FormWindowState.Normal)
                   Collegato()
                   Premi(M.Button201, Function() M.Panel211.Visible)
                   ' The iconized choice saved by the first step must be read back after the
                   ' restart.
                   Assert.True(M.RadioButton103.Checked)
                   M.EsciToolStripMenuItem.PerformClick()
               End Sub)
        ' Reached only if Esci did not end the process.
        Assert.True(False, "Esci non ha chiuso il programma")
    End Sub

End Class
