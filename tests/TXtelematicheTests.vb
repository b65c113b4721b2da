' Trasmissioni Corrispettivi (TXtelematiche, Button210 di Main) contro la stampante sostitutiva e il sostituto
' dell'A.d.E. (TXcurl.bat accanto all'exe). Stampante di partenza: chiusure 1-3 dei tre giorni passati, 1 e 2
' trasmesse, 3 no. Un test che la cambia (o la vuole col vecchio firmware) la fa ripartire alla fine.
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports telreRio

''' <summary>
''' Tests the Trasmissioni Corrispettivi window by working the default Main and TXtelematiche form
''' instances inside Esegui. Each test checks grid rows, labels, the message texts gathered in
''' Messaggi, and the XML or CSV files written. Pronto brings Main to a connected state with the
''' wanted firmware. It restarts the printer only when Main is not connected, a restart is asked
''' for, or the firmware differs from the shared fwAttuale. Tests that send printer commands or
''' export a closure set sporca, and Dispose then closes leftover windows and restores the starting
''' printer with new firmware. Riga builds the expected grid row for the starting closures 1-3, with
''' dates counted back from today.
''' </summary>
Public Class TXtelematicheTests
    Implements IDisposable

    ''' <summary>
    ''' Firmware of the printer Main is connected to, shared by all tests. It is emptied while a
    ''' restart is under way, so a Pronto that fails leaves it empty and the next Pronto restarts
    ''' again.
    ''' </summary>
    Private Shared fwAttuale As String = ""
    ''' <summary>
    ''' Set by any test that changes the printer's closures, so that Dispose restarts it from the
    ''' starting state.
    ''' </summary>
    Private sporca As Boolean

    ''' <summary>
    ''' Returns the default Main instance the program itself uses, so tests act on the same form the
    ''' program shows.
    ''' </summary>
    Private Shared ReadOnly Property M As telreRio.Main
        Get
            Return Global.telreRio.My.MyProject.Forms.Main
        End Get
    End Property

    Private Shared Function Campo(nome As String) As Boolean
        ' GetField returns Nothing for a name that does not match a private instance field, and
        ' the GetValue call then throws.
        Return CBool(GetType(telreRio.Main).GetField(nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(M))
    End Function

    ''' <summary>
    ''' Main mostrato e collegato alla stampante di partenza col firmware fw. La stampante riparte mentre Main, per
    ''' questa finestra, ha chiuso il collegamento; Main legge il firmware solo all'avvio: se ne impostano le
    ''' variabili come le imposta l'avvio.
    ''' </summary>
    Private Shared Sub Pronto(Optional fw As String = "new", Optional rinnova As Boolean = False)
        Dim collegato As Boolean
        ' True only when Main is shown, connected, and not in the middle of a data request.
        Esegui(Sub() collegato = M.Visible AndAlso StampanteConnessa AndAlso Not Campo("RichiestaDatiInCorso"))
        If Not collegato OrElse rinnova OrElse fw <> fwAttuale Then
            fwAttuale = ""
            ' Opening TXtelematiche first makes Main close its printer connection, so Main is not
            ' connected when the printer goes down.
            If collegato Then Esegui(Sub() Apri())
            FermaStampante() : AvviaStampante(fw) : ScriviIni(3)
            ' The connection is opened and closed at once, only to wait until the restarted
            ' printer accepts connections.
            Collega().Close()
            Esegui(Sub()
                       ' Mirrors what Main sets at start: "new" gives OV01.11G and "old" gives
                       ' OV01.11.
                       ModelloNewFW = (fw = "new") : VersioneFW = If(ModelloNewFW, "OV01.11G", "OV01.11")
                       ' When the window was opened above, clicking its PictureBox2 returns to
                       ' Main; otherwise Main is shown for the first time. In both cases the wait
                       ' below then requires the initial data request to have finished.
                       If collegato Then Clic(Global.telreRio.My.MyProject.Forms.TXtelematiche.PictureBox2) Else M.Show()
                       Assert.True(Attendi(Function() M.Visible AndAlso StampanteConnessa AndAlso Campo("RichiestaDatiIniziali") AndAlso Not Campo("RichiestaDatiInCorso"), 60), "Main non si collega")
                   End Sub)
            fwAttuale = fw
        End If
        ' Every call, with or without a restart, leaves Messaggi empty and Risposta set to Yes.
        Messaggi.Clear() : Risposta = MsgBoxResult.Yes
    End Sub

    ''' <summary>Un collegamento alla stampante sostitutiva, appena questa risponde.</summary>
    Private Shared Function Collega() As TcpClient
        ' Retries every 200 ms for up to 300 tries, about 60 seconds, while the printer starts.
        ' The final attempt after the loop lets its SocketException reach the test.
        For i = 1 To 300
            Try
                Return New TcpClient("127.0.0.1", Porta)
            Catch ex As SocketException
                Thread.Sleep(200)
            End Try
        Next
        Return New TcpClient("127.0.0.1", Porta)
    End Function

    ''' <summary>Chiude le finestre rimaste dal loro tasto e rimette la stampante di partenza se il test l'ha cambiata.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Esegui(Sub()
                   ' ToList copies each list because closing a form changes OpenForms during the
                   ' loop.
                   For Each f In Application.OpenForms.OfType(Of Documentazione).ToList() : f.Close() : Next
                   ' TXtelematiche windows are closed through PictureBox2 rather than Close, so
                   ' the return to Main runs as it does for the user.
                   For Each f In Application.OpenForms.OfType(Of TXtelematiche).ToList() : Clic(f.PictureBox2) : Next
                   ' The result is not asserted: if Main does not reconnect, the next Pronto finds
                   ' it not connected and restarts the printer.
                   Attendi(Function() M.Visible AndAlso StampanteConnessa AndAlso Not Campo("RichiestaDatiInCorso"), 20)
               End Sub)
        ' Also restores when the last Pronto failed (fwAttuale empty) or used the old firmware.
        If sporca OrElse fwAttuale <> "new" Then Pronto("new", True)
    End Sub

    ''' <summary>Apre la finestra da Main (Button210) e attende che abbia letto l'ultima chiusura.</summary>
    Private Shared Function Apri() As TXtelematiche
        For i = 1 To 10
            ' Clicks only while Main is not mid-request, and retries up to ten times, one second
            ' apart, until Main hides.
            If Not Campo("RichiestaDatiInCorso") Then M.Button210.PerformClick()
            If Attendi(Function() Not M.Visible, 1) Then Exit For
        Next
        Dim t = Global.telreRio.My.MyProject.Forms.TXtelematiche
        ' Ready means shown, with a last closure above 0 and Panel23 hidden. Messaggi is cleared
        ' afterwards so each test sees only its own messages.
        Assert.True(Attendi(Function() t.Visible AndAlso t.NumericUpDown4.Value > 0 AndAlso Not t.Panel23.Visible, 30), "TXtelematiche non legge l'ultima chiusura")
        Messaggi.Clear()
        Return t
    End Function

    ''' <summary>Comandi dati alla stampante da fuori del programma (come dalla tastiera della cassa).</summary>
    Private Sub Stampante(cmd As String, volte As Integer)
        Using c = Collega()
            ' The same command is sent volte times on one connection. Each reply, read into a
            ' 1024-byte buffer, must start with 00.
            Dim s = c.GetStream(), b = Encoding.UTF8.GetBytes(cmd), buf(1023) As Byte
            For i = 1 To volte
                s.Write(b, 0, b.Length)
                Assert.StartsWith("00", Encoding.UTF8.GetString(buf, 0, s.Read(buf, 0, buf.Length)))
            Next
        End Using
        sporca = True
    End Sub

    Private Shared Function Righe(t As TXtelematiche) As List(Of String)
        ' Each row becomes its cell values joined by ';', so an empty cell gives two adjacent
        ' separators, as in Riga.
        Return t.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(";", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList()
    End Function

    Private Shared Function Cerca(t As TXtelematiche, modo As RadioButton, filtro As RadioButton) As List(Of String)
        ' modo picks the search by number (RadioButton1) or by date (RadioButton2), and filtro
        ' picks the state filter. Button3 then runs the search.
        modo.Checked = True : filtro.Checked = True
        Messaggi.Clear()
        t.Button3.PerformClick()
        Return Righe(t)
    End Function

    Private Shared Function Giorno(n As Integer, Optional f As String = "dd/MM/yyyy") As String
        ' Closure n of the starting printer is dated 4 - n days ago: Giorno(3) is yesterday and
        ' Giorno(4) is today.
        Return Date.Today.AddDays(n - 4).ToString(f)
    End Function

    ''' <summary>La riga della chiusura n di partenza: la n è di 4 - n giorni fa, 1 e 2 trasmesse quel giorno.</summary>
    Private Shared Function Riga(n As Integer) As String
        ' Example: Riga(3) is "3;<yesterday>;Non trasmesso;;" and Riga(1) is "1;<3 days
        ' ago>;Trasmissione OK;<same date>;<that date as yyMMdd>00001".
        If n > 2 Then Return n & ";" & Giorno(n) & ";Non trasmesso;;"
        Return n & ";" & Giorno(n) & ";Trasmissione OK;" & Giorno(n) & ";" & Giorno(n, "yyMMdd") & n.ToString("00000")
    End Function

    Private Shared Function CartellaXml() As String
        Dim d = Path.Combine(Cartella, "XML", Matricola)
        ' The folder is emptied so that Files lists only what this test writes. It is returned
        ' without being created.
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Return d
    End Function

    Private Shared Function Files(d As String) As IEnumerable(Of String)
        ' Ordinal order keeps the expected name lists independent of culture.
        Return Directory.GetFiles(d).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal)
    End Function

    Private Shared Function IdOperazione(f As String) As String
        Dim x = File.ReadAllText(f)
        ' 14 is the length of "<IdOperazione>", so i points just past the opening tag.
        Dim i = x.IndexOf("<IdOperazione>") + 14
        Return x.Substring(i, x.IndexOf("</IdOperazione>") - i)
    End Function

    ''' <summary>Legge col tasto Button1 l'XML delle righe date; i messaggi dopo la conferma.</summary>
    Private Shared Function LeggiXml(t As TXtelematiche, ParamArray righe() As Integer) As List(Of String)
        Dim esiti As New List(Of String)
        For Each r In righe
            ' Row indexes start at 0: in a search from closure 1, row 0 is closure 1 and row 2 is
            ' closure 3.
            t.DataGridView1.CurrentCell = t.DataGridView1(0, r)
            Messaggi.Clear()
            t.Button1.PerformClick()
            ' The first message must be the confirmation prompt; only the messages after it are
            ' returned.
            Assert.StartsWith("ATTENZIONE!! E' richiesta la lettura e il salvataggio del file XML dell'Azzeramento Fiscale ", Messaggi(0))
            esiti.AddRange(Messaggi.Skip(1))
        Next
        Return esiti
    End Function

    ''' <summary>Elenca le chiusure dalla 1 e porta la 3 (non trasmessa) a ESPORTATO col tasto Button7.</summary>
    Private Sub Esporta(t As TXtelematiche)
        t.NumericUpDown4.Value = 1
        ' The search runs from closure 1 over all states, so row 2 below is closure 3.
        Cerca(t, t.RadioButton1, t.RadioButton3)
        t.DataGridView1.CurrentCell = t.DataGridView1(0, 2)
        Messaggi.Clear()
        ' Set before the click so that even a failed export still leads Dispose to restore the
        ' printer.
        sporca = True
        t.Button7.PerformClick()
    End Sub

    ''' <summary>Invia col tasto Button5 la chiusura 3 esportata, unica riga del filtro ESPORTATI (il sostituto risponde in input.xml).</summary>
    Private Shared Sub Invia(t As TXtelematiche)
        ' Closure 3 must be the only exported row, otherwise unchanged apart from its state.
        Assert.Equal({Riga(3).Replace("Non trasmesso", "Esportato")}, Cerca(t, t.RadioButton1, t.RadioButton6))
        ' Removed first so that the later comparison with output.xml reads the file written by
        ' this send.
        File.Delete(Path.Combine(Cartella, "output.xml"))
        Messaggi.Clear()
        t.Button5.PerformClick()
        ' The confirmation comes first and the result third; callers check the third message.
        Assert.Equal(3, Messaggi.Count)
        Assert.StartsWith("ATTENZIONE!! E' richiesto l'invio del file XML dell'Azzeramento Fiscale 3 con stato ESPORTATO", Messaggi(0))
    End Sub

    ' ------------------------------------------------------------------ i lavori

    <Fact>
    Public Sub Si_apre_da_Main_con_ultima_chiusura_e_intestazione()
        Pronto()
        Esegui(Sub()
                   Dim t = Apri()
                   ' Main stays hidden while the window is open. The window copies Main's labels
                   ' and the firmware text, both closure fields start at 3, and the grid is empty
                   ' until a search runs.
                   Assert.False(M.Visible)
                   Assert.Equal("telreRio versione " & AppVersion & " - Trasmissioni Corrispettivi", t.Text)
                   Assert.Equal({M.Label1.Text, M.Label2.Text, "Versione FW: " & VersioneFW}, {t.Label1.Text, t.Label2.Text, t.Label223.Text})
                   Assert.Equal({3D, 3D}, {t.NumericUpDown4.Value, t.NumericUpDown1.Value})
                   Assert.True(t.RadioButton3.Checked)
                   Assert.Empty(Righe(t))
               End Sub)
    End Sub

    <Fact>
    Public Sub Ricerca_per_numero_e_per_data_con_ogni_filtro()
        Pronto()
        Esegui(Sub()
                   ' Per data da 5 giorni fa a oggi: tre date senza chiusura (53) saltate.
                   Dim t = Apri()
                   t.NumericUpDown4.Value = 1
                   t.DateTimePicker1.Value = Date.Today.AddDays(-5)
                   For Each modo In {t.RadioButton1, t.RadioButton2}
                       ' Each state filter is paired with the closures it must return: all three,
                       ' transmitted 1 and 2, not transmitted 3, and exported none.
                       For Each c In {(t.RadioButton3, {1, 2, 3}), (t.RadioButton4, {1, 2}), (t.RadioButton5, {3}), (t.RadioButton6, New Integer() {})}
                           Assert.Equal(c.Item2.Select(AddressOf Riga), Cerca(t, modo, c.Item1))
                           Assert.Equal(c.Item2.Length.ToString, t.Label4.Text)
                           ' Every search gives exactly two messages: the confirmation and the
                           ' result.
                           Assert.Equal(2, Messaggi.Count)
                       Next
                       ' After the inner loop, Messaggi holds only the last search, the exported
                       ' filter, which finds nothing.
                       Assert.Equal({If(modo Is t.RadioButton1, "ATTENZIONE!! Si conferma la ricerca per Chiusura Fiscale?", "ATTENZIONE!! Si conferma la ricerca per Data?"),
                                     "ATTENZIONE!! Ricerca Chiusure Fiscali eseguita con successo. Nessuna Chiusura Fiscale trovata per la selezione inserita."}, Messaggi)
                   Next
                   Cerca(t, t.RadioButton2, t.RadioButton3)
                   ' A search that finds rows ends with the other success message.
                   Assert.Equal("ATTENZIONE!! Ricerca Chiusure Fiscali eseguita con successo. Le Chiusure Fiscali trovate sono state inserite nell'elenco.", Messaggi.Last)
                   ' giorni degli anni 2000-2009 (AAMMGG con lo zero iniziale)
                   t.DateTimePicker1.Value = #3/10/2005# : t.DateTimePicker2.Value = #3/15/2005#
                   Assert.Empty(Cerca(t, t.RadioButton2, t.RadioButton3))
                   Assert.Equal("ATTENZIONE!! Ricerca Chiusure Fiscali eseguita con successo. Nessuna Chiusura Fiscale trovata per la selezione inserita.", Messaggi.Last)
               End Sub)
    End Sub

    <Fact>
    Public Sub Ricerche_rifiutate_oltre_31_chiusure_o_13_giorni_con_il_loro_messaggio()
        Pronto()
        Stampante("x/7///", 29)      ' chiusure 4-32, oggi
        Esegui(Sub()
                   Dim t = Apri()
                   ' 3 starting closures plus 29 new ones make 32 the last closure.
                   Assert.Equal(32D, t.NumericUpDown1.Value)
                   ' Neither search method is checked yet, which gives the first message below.
                   t.Button3.PerformClick()
                   t.RadioButton1.Checked = True
                   ' Start 0 and start 33 are refused: 33 is past the last closure, 32.
                   t.NumericUpDown4.Value = 0 : t.Button3.PerformClick()
                   t.NumericUpDown4.Value = 33 : t.Button3.PerformClick()
                   ' From 1 to 32 is 32 closures, one more than the 31 accepted.
                   t.NumericUpDown4.Value = 1 : t.Button3.PerformClick()
                   t.RadioButton2.Checked = True
                   ' A start date of tomorrow is refused, then a span from 14 days ago to
                   ' yesterday is refused.
                   t.DateTimePicker1.Value = Date.Today.AddDays(1) : t.Button3.PerformClick()
                   t.DateTimePicker1.Value = Date.Today.AddDays(-14)
                   t.DateTimePicker2.Value = Date.Today.AddDays(-1) : t.Button3.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Selezionare il metodo di ricerca tra ricerca per Chiusura Fiscale o ricerca per Data!",
                                 "ATTENZIONE!! Selezionare  almeno la Chiusura Fiscale iniziale (Dal numero...)!",
                                 "ATTENZIONE!! L'ultima Chiusura Fiscale è la 32! Nella Chiusura iniziale indicare una Chiusura Fiscale minore o uguale all'ultima Chiusura Fiscale.",
                                 "ATTENZIONE!! E' consentita la ricerca di massimo 30 Chiusure Fiscali!",
                                 "ATTENZIONE!! La Data iniziale indicata è superiore alla data odierna! Indicare una Data di ricerca iniziale corretta.",
                                 "ATTENZIONE!! E' consentita la ricerca in un massimo di 12 giorni tra la data iniziale e la data finale!"}, Messaggi)
                   ' No refused search fills the grid.
                   Assert.Empty(Righe(t))
                   ' Al limite: 31 chiusure (2-32), 13 giorni (da 13 giorni fa a ieri).
                   t.NumericUpDown4.Value = 2
                   ' From 2 to 32 is exactly 31 closures, the widest span accepted.
                   Assert.Equal(Enumerable.Range(2, 31).Select(Function(n) n.ToString), Cerca(t, t.RadioButton1, t.RadioButton3).Select(Function(r) r.Split(";"c)(0)))
                   Assert.Equal("31", t.Label4.Text)
                   t.DateTimePicker1.Value = Date.Today.AddDays(-13)
                   Assert.Equal({Riga(1), Riga(2), Riga(3)}, Cerca(t, t.RadioButton2, t.RadioButton3))
               End Sub)
    End Sub

    <Fact>
    Public Sub Legge_e_salva_XML_della_chiusura_scelta_con_il_suo_esito()
        Pronto()
        Esegui(Sub()
                   Dim t = Apri()
                   ' d1 and d3 are the days of closures 1 and 3, in the form used in file names.
                   Dim d = CartellaXml(), d1 = Giorno(1, "yyyy-MM-dd"), d3 = Giorno(3, "yyyy-MM-dd")
                   t.NumericUpDown4.Value = 1
                   Cerca(t, t.RadioButton1, t.RadioButton3)
                   Assert.Equal({"Attenzione!! Lettura e salvataggio del file XML dell'Azzeramento 1 eseguito con successo. Il file XML trasmesso è stato salvato nella cartella XML\" & Matricola &
                                 " con il nome AzzeramentoTX_1_" & d1 & ".XML e la risposta dell'A.d.E con il nome Esito_Azzeramento_1_" & d1 & ".XML",
                                 "Attenzione!! Lettura e salvataggio del file XML dell'Azzeramento 3 eseguito con successo. Il file XML è stato salvato nella cartella XML\" & Matricola &
                                 " con il nome AzzeramentoNoTX_3_" & d3 & ".XML"}, LeggiXml(t, 0, 2))
                   ' Transmitted closure 1 is saved as AzzeramentoTX together with its Esito
                   ' response, while closure 3 is saved only as AzzeramentoNoTX.
                   Assert.Equal({"AzzeramentoNoTX_3_" & d3 & ".XML", "AzzeramentoTX_1_" & d1 & ".XML", "Esito_Azzeramento_1_" & d1 & ".XML"}, Files(d))
                   Assert.Contains("<Progressivo>1</Progressivo>", File.ReadAllText(Path.Combine(d, "AzzeramentoTX_1_" & d1 & ".XML")))
                   Assert.Contains("<Progressivo>3</Progressivo>", File.ReadAllText(Path.Combine(d, "AzzeramentoNoTX_3_" & d3 & ".XML")))
                   ' The Esito's IdOperazione equals the transmission ID shown in Riga(1).
                   Assert.Equal(Giorno(1, "yyMMdd") & "00001", IdOperazione(Path.Combine(d, "Esito_Azzeramento_1_" & d1 & ".XML")))
               End Sub)
    End Sub

    <Fact>
    Public Sub Esporta_l_elenco_su_csv()
        Pronto()
        Esegui(Sub()
                   Dim t = Apri()
                   t.NumericUpDown4.Value = 1
                   Cerca(t, t.RadioButton1, t.RadioButton3)
                   Dim nome = Path.Combine(Cartella, "corrispettivi.csv")
                   Salva(t.SaveFileDialog1, nome)
                   t.Button4.PerformClick()
                   Assert.Equal("ATTENZIONE!! Elenco Azzeramenti Fiscali salvato con successo in file CSV.", Messaggi.Last)
                   ' The CSV holds a header, then each starting row followed by ';' and CRLF.
                   Assert.Equal("AZZERAMENTO;DATA AZZERAMENTO;STATO AZZERAMENTO;DATA TRASMISSIONE;ID TRASMISSIONE;" & vbCrLf &
                                String.Concat({1, 2, 3}.Select(Function(n) Riga(n) & ";" & vbCrLf)), File.ReadAllText(nome))
               End Sub)
    End Sub

    <Fact>
    Public Sub Segna_la_chiusura_non_trasmessa_come_esportata()
        Pronto()
        Esegui(Sub()
                   Dim t = Apri()
                   Esporta(t)
                   Assert.Equal(3, Messaggi.Count)
                   Assert.StartsWith("ATTENZIONE!! E' richiesto il cambio di stato da NON TRASMESSO a ESPORTATO per l'Azzeramento Fiscale 3.", Messaggi(0))
                   Assert.Equal("ATTENZIONE!! Cambio stato in ESPORTATO eseguito con successo! Verificare nell'elenco dopo aver avviato una nuova ricerca con il tasto AVVIA RICERCA.", Messaggi(2))
                   ' Searching again with the exported filter now shows closure 3 as Esportato.
                   Assert.Equal({Riga(3).Replace("Non trasmesso", "Esportato")}, Cerca(t, t.RadioButton1, t.RadioButton6))
                   Messaggi.Clear()
                   ' A second export of the same row is refused because it is no longer NON
                   ' TRASMESSO.
                   t.Button7.PerformClick()
                   Assert.Equal({"ATTENZIONE!! L'Azzeramento selezionato in elenco non è nello stato NON TRASMESSO!"}, Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub Invia_la_chiusura_esportata_all_AdE_e_salva_la_risposta()
        Pronto()
        Esegui(Sub()
                   Dim t = Apri()
                   Dim d = CartellaXml(), d3 = Giorno(3, "yyyy-MM-dd")
                   t.NumericUpDown4.Value = 1
                   Cerca(t, t.RadioButton1, t.RadioButton3)
                   Messaggi.Clear()
                   ' Sending before the export is refused, with that single message.
                   t.Button5.PerformClick()
                   Assert.Equal({"ATTENZIONE!! L'Azzeramento selezionato in elenco non è nello stato ESPORTATO! E' consentito l'invio dei soli azzeramenti con stato ESPORTATO."}, Messaggi)
                   Esporta(t)
                   Invia(t)
                   Dim esito = Path.Combine(d, "Esito_Azzeramento_3_" & d3 & ".XML")
                   Assert.Equal("Attenzione!! Il file XML dei Corrispettivi dell' Azzeramento 3 è stato salvato con il nome Azzeramento_3_" & d3 & ".XML ed inviato con successo e ricevuto dall'A.d.E. con ID " &
                                IdOperazione(esito) & ". E' stato salvato il file XML di risposta Esito_Azzeramento_3_" & d3 & ".XML.", Messaggi(2))
                   Assert.Contains("<Progressivo>3</Progressivo>", File.ReadAllText(Path.Combine(d, "Azzeramento_3_" & d3 & ".XML")))
                   ' The saved Azzeramento file must match output.xml exactly, and input.xml must
                   ' not be left behind.
                   Assert.Equal(File.ReadAllText(Path.Combine(d, "Azzeramento_3_" & d3 & ".XML")), File.ReadAllText(Path.Combine(Cartella, "output.xml")))
                   Assert.False(File.Exists(Path.Combine(Cartella, "input.xml")))
               End Sub)
    End Sub

    <Fact>
    Public Sub Chiusura_riporta_Main_collegato_e_il_server_stampa()
        Pronto()
        Esegui(Sub()
                   Dim t = Apri()
                   ' Button10 closes the window and returns to Main. A file then dropped in
                   ' Cartella_Stampa must still be printed with an OK response.
                   t.Button10.PerformClick()
                   Assert.False(t.Visible)
                   Assert.True(Attendi(Function() M.Visible AndAlso StampanteConnessa, 20), "Main non torna")
                   Dim risp = Path.Combine(Cartella, "Cartella_LOG", "Response_ritorno_tx.xml")
                   File.Delete(risp)
                   File.WriteAllText(Path.Combine(Cartella, "Cartella_Stampa", "ritorno_tx.txt"), "3/S/ACQUA//1/1.50/1////0/" & vbCrLf & "5/1/0////PC//" & vbCrLf)
                   Assert.True(Attendi(Function() File.Exists(risp) AndAlso Not File.Exists(Path.Combine(Cartella, "Cartella_Stampa", "ritorno_tx.apes")), 60), "il file non è stato stampato")
                   ' A condition that is never true just waits one second before the response is
                   ' read.
                   Attendi(Function() False, 1)
                   Assert.Contains("<ESITO>OK</ESITO>", File.ReadAllText(risp).Replace(" ", "").ToUpper)
               End Sub)
    End Sub

    ' ------------------------------------------------------------------ rami ed errori

    <Fact>
    Public Sub Codici_51_e_59_nella_lettura_XML()
        Pronto()
        Esegui(Sub()
                   ' PortaUDP points at PortaTramite only while the window opens, and the Finally
                   ' restores it even if Apri fails.
                   PortaUDP = PortaTramite()
                   Dim t As TXtelematiche
                   Try
                       t = Apri()
                   Finally
                       PortaUDP = Porta
                   End Try
                   t.NumericUpDown4.Value = 1
                   Cerca(t, t.RadioButton1, t.RadioButton3)
                   For Each c In {"51", "59"}
                       ' Each pass clears Guasti and sets a single entry for ",/101/" with code c.
                       ' The only message after the confirmation must then be the one for that
                       ' code.
                       Guasti.Clear() : Guasti(",/101/") = c & "/00/00/"
                       Assert.Equal({If(c = "51", "Attenzione!! Nessun dato corrispettivi per la Chiusura 1!", "Attenzione!! Errore di impostazione del range di ricerca!")}, LeggiXml(t, 0))
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub Vecchio_firmware_codice_52_XML_dal_blocco_e_invio_che_aggiorna_la_riga()
        ' With the old firmware the printer restarts and Main's firmware globals become OV01.11;
        ' two new closures dated today follow.
        Pronto("old")
        Stampante("x/7///", 2)       ' chiusure 4 e 5, oggi
        Esegui(Sub()
                   Dim t = Apri()
                   Dim d = CartellaXml(), d1 = Giorno(1, "yyyy-MM-dd"), oggi = Giorno(4, "yyyy-MM-dd")
                   ' Per data: k/ di oggi risponde 52 con la 4, poi */ 00 con la 5.
                   t.DateTimePicker1.Value = Date.Today.AddDays(-3)
                   ' Five rows: the three starting closures, plus 4 and 5, both dated today and
                   ' not transmitted.
                   Assert.Equal({Riga(1), Riga(2), Riga(3), "4;" & Giorno(4) & ";Non trasmesso;;", "5;" & Giorno(4) & ";Non trasmesso;;"}, Cerca(t, t.RadioButton2, t.RadioButton3))
                   Assert.Equal("5", t.Label4.Text)
                   ' XML dal blocco 1/98/4: quello di oggi contiene le chiusure 4 e 5, si salva la 5.
                   Assert.All(LeggiXml(t, 0, 4), Sub(m) Assert.StartsWith("ATTENZIONE!! Lettura e salvataggio del file XML dell'Azzeramento ", m))
                   ' With the old firmware the file names end in lowercase .xml, and closure 4
                   ' produces no file.
                   Assert.Equal({"AzzeramentoNoTX_5_" & oggi & ".xml", "AzzeramentoTX_1_" & d1 & ".xml", "Esito_Azzeramento_1_" & d1 & ".xml"}, Files(d))
                   Dim x5 = File.ReadAllText(Path.Combine(d, "AzzeramentoNoTX_5_" & oggi & ".xml"))
                   Assert.True(x5.Contains("<Progressivo>5</Progressivo>") AndAlso Not x5.Contains("<Progressivo>4</Progressivo>"))
                   Assert.Equal(Giorno(1, "yyMMdd") & "00001", IdOperazione(Path.Combine(d, "Esito_Azzeramento_1_" & d1 & ".xml")))
                   ' Esportata e inviata: la riga diventa trasmessa oggi con l'ID della risposta.
                   Esporta(t)
                   Assert.Equal("ATTENZIONE!! Cambio stato in ESPORTATO eseguito con successo! Verificare nell'elenco dopo aver avviato una nuova ricerca con il tasto AVVIA RICERCA.", Messaggi.Last)
                   ' Closures 4 and 5 stay not transmitted, so closure 3 is still the only
                   ' exported row that Invia expects.
                   Invia(t)
                   Assert.StartsWith("ATTENZIONE!! L'esito contenuto nella risposta della agenzia delle entrate è OK.", Messaggi(2))
                   Dim id = IdOperazione(Path.Combine(d, "Risposta_3.xml"))
                   ' After the send, the grid holds only closure 3, now transmitted today with the
                   ' ID read from Risposta_3.xml.
                   Assert.Equal({"3;" & Giorno(3) & ";Trasmissione OK;" & Date.Today.ToString("dd/MM/yyyy") & ";" & id}, Righe(t))
                   Assert.Contains("<Progressivo>3</Progressivo>", File.ReadAllText(Path.Combine(d, "Azzeramento_3_" & Giorno(3, "yyyy-MM-dd") & ".xml")))
               End Sub)
    End Sub

End Class
