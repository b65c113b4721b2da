' Lettura DFGE (Button209 di Main) e Trasmissioni Lotteria (Button211) contro la stampante sostitutiva,
' aperte, usate e chiuse dai loro tasti. La stampante riparte una volta dallo stato iniziale: chiusure 1-3 dei
' tre giorni passati (tre scontrini ciascuna, un file lotteria ciascuna: 1 e 2 trasmessi, 3 no), giornata vuota.
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports telreRio

''' <summary>
''' Each test first calls Pronto, which reuses the same Main window and stub printer across tests
''' through the shared fwAttuale and commAttuale, and restarts them only when needed. The test
''' bodies run inside Esegui, so the window code runs on the single window thread while message
''' boxes are answered automatically and recorded in Messaggi. Dispose closes the child windows and
''' puts back the new firmware on connection type 3.
''' </summary>
Public Class DFGETests
    Implements IDisposable

    ''' <summary>
    ''' Flags for reaching Main's private instance members through reflection, used by Campo, Pronto
    ''' and the Lotteria helpers.
    ''' </summary>
    Private Const NP As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    ''' <summary>
    ''' Shared because xUnit builds a new class instance for every test, so this is the only place
    ''' the firmware the stub runs with survives between tests; it is set only after Main has
    ''' connected.
    ''' </summary>
    Private Shared fwAttuale As String = ""
    ''' <summary>
    ''' Shared for the same reason as fwAttuale; starting at 3 matches what the default Pronto asks
    ''' for.
    ''' </summary>
    Private Shared commAttuale As Integer = 3

    Private ReadOnly Property M As telreRio.Main
        Get
            Return Global.telreRio.My.MyProject.Forms.Main
        End Get
    End Property

    ''' <summary>
    ''' Trims each item's text, so assertions compare list contents without the padding the windows
    ''' add.
    ''' </summary>
    Private Shared Function Voci(l As ListBox) As List(Of String)
        Return l.Items.Cast(Of Object).Select(Function(x) x.ToString.Trim).ToList()
    End Function

    Private Function Campo(nome As String) As Boolean
        ' GetField returns Nothing for an unknown name, so a misspelled field fails here with a
        ' null reference rather than reading False.
        Return CBool(GetType(telreRio.Main).GetField(nome, NP).GetValue(M))
    End Function

    ''' <summary>
    ''' Main mostrato e collegato alla stampante col firmware fw, per il collegamento commType. La prima volta nel giro e a
    ''' ogni cambio di firmware o di collegamento la stampante riparte dallo stato iniziale e Main la rilegge come
    ''' all'avvio (un altro collegamento dopo aver riletto bravoRix.ini).
    ''' </summary>
    Private Sub Pronto(Optional fw As String = "new", Optional commType As Integer = 3)
        Dim collegato As Boolean
        ' Points the windows back at the stub's own port, so a connection to the proxy opened by
        ' ConGuasti is not reused by later windows.
        PortaUDP = Porta
        ' Visible and StampanteConnessa are read on the window thread, the same thread Main
        ' updates them from.
        Esegui(Sub() collegato = M.Visible AndAlso StampanteConnessa)
        ' Restarts when Main is not yet connected, or when the firmware or connection type
        ' differs; for example, after Pronto("old") a later Pronto() sees "new" <> "old" and
        ' restarts.
        If Not collegato OrElse fw <> fwAttuale OrElse commType <> commAttuale Then
            ' FermaMain must run before the stub is killed, so Main's services, connection and
            ' buttons are down while the printer is gone.
            If collegato Then Esegui(AddressOf FermaMain)
            ' FermaStampante comes first so the stub always restarts from its initial state, since
            ' AvviaStampante returns early when the same firmware is already running. The ini is
            ' then written for the requested connection.
            FermaStampante() : AvviaStampante(fw) : ScriviIni(commType)
            ' Polls for up to 150 × 200 ms = 30 s until a TCP connection to the stub succeeds,
            ' because Main would give up on a printer that is not answering yet.
            For i = 1 To 150        ' Main non riprova se la stampante non risponde ancora
                Try
                    Using c As New TcpClient("127.0.0.1", Porta)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Thread.Sleep(200)
                End Try
            Next
            Esegui(Sub()
                       ' Only when Main is already shown and the connection type changes:
                       ' LoadParametri rereads the new bravoRix.ini, and clearing
                       ' StampanteConnessa makes Main connect again with the new type. A hidden
                       ' Main gets this from Show instead.
                       If M.Visible AndAlso commType <> commAttuale Then      ' come all'avvio: nessun collegamento, poi quello del nuovo tipo
                           GetType(telreRio.Main).GetMethod("LoadParametri", NP).Invoke(M, Nothing)
                           StampanteConnessa = False
                       End If
                       ' An already open Main only restarts its initial-data request through
                       ' RileggiStampante. The first time, Show goes through Main's normal
                       ' startup.
                       If M.Visible Then RileggiStampante() Else M.Show()
                       ' The ModelloNewFW check makes the wait end only after Main has read the
                       ' restarted stub, not while it still holds the old firmware's data; the
                       ' limit is 60 s.
                       Assert.True(Attendi(Function() M.Visible AndAlso StampanteConnessa AndAlso Campo("RichiestaDatiIniziali") AndAlso
                                               Not Campo("RichiestaDatiInCorso") AndAlso ModelloNewFW = (fw = "new"), 60), "Main non si collega")
                   End Sub)
            ' Updated only after the assertion passes, so a failed connection leaves the old
            ' values and the next Pronto tries again.
            fwAttuale = fw : commAttuale = commType
        End If
        ' Each test starts with an empty message log and Yes as the answer to Yes/No boxes,
        ' whatever the previous test left.
        Messaggi.Clear() : Risposta = MsgBoxResult.Yes
    End Sub

    ''' <summary>Dopo ogni test: finestre figlie chiuse, Main visibile e collegato, firmware nuovo.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Esegui(Sub()
                   ' ToList takes a snapshot because closing forms changes Application.OpenForms.
                   ' OrderBy on a Boolean puts False first, so Documentazione windows close before
                   ' DFGE and TXlotteria_G100.
                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) TypeOf x Is Documentazione OrElse TypeOf x Is DFGE OrElse TypeOf x Is TXlotteria_G100) _
                                 .OrderBy(Function(x) Not TypeOf x Is Documentazione).ToList()
                       f.Close()
                   Next
                   ' Closing a child window brings Main back; the wait allows up to 30 s for it to
                   ' reconnect.
                   Assert.True(Attendi(Function() M.Visible AndAlso StampanteConnessa, 30), "Main non torna")
               End Sub)
        ' Called outside Esegui because Pronto makes its own Esegui calls. It restores the default
        ' only after tests that used the old firmware or connection type 2.
        If fwAttuale <> "new" OrElse commAttuale <> 3 Then Pronto()
    End Sub

    ''' <summary>Preme il tasto di Main (di nuovo, se Main è occupato a leggere la stampante o a stampare) finché la finestra si apre.</summary>
    Private Sub Premi(tasto As Button)
        ' The predicate clicks again on every poll (about every 20 ms) while Main is still
        ' visible. Opening the child window hides Main, so Main being hidden counts as success;
        ' clicks made while Main is busy are simply repeated.
        Assert.True(Attendi(Function()
                                If M.Visible Then tasto.PerformClick()
                                Return Not M.Visible
                            End Function, 30), tasto.Text & ": la finestra non si apre")
    End Sub

    ''' <summary>
    ''' Opens DFGE from Main and waits until Label4 shows the DFGE number of the last closure and
    ''' Panel23 is hidden. It then clears the messages raised while opening, so tests check only
    ''' their own messages.
    ''' </summary>
    Private Function ApriDFGE() As DFGE
        Premi(M.Button209)
        Dim d = Global.telreRio.My.MyProject.Forms.DFGE
        Assert.True(Attendi(Function() d.Visible AndAlso d.Label4.Text.Contains("DFGE numero") AndAlso Not d.Panel23.Visible, 30), "DFGE non legge l'ultima chiusura: " & d.Label4.Text)
        Messaggi.Clear()
        Return d
    End Function

    ''' <summary>
    ''' Same pattern for Lotteria: the window is ready once NumericUpDown4 holds a closure number
    ''' above 0 and Panel23 is hidden.
    ''' </summary>
    Private Function ApriLotteria() As TXlotteria_G100
        Premi(M.Button211)
        Dim l = Global.telreRio.My.MyProject.Forms.TXlotteria_G100
        Assert.True(Attendi(Function() l.Visible AndAlso l.NumericUpDown4.Value > 0 AndAlso Not l.Panel23.Visible, 30), "Lotteria non legge l'ultima chiusura")
        Messaggi.Clear()
        Return l
    End Function

    ''' <summary>Chiude la finestra dal suo tasto: Main torna visibile e il suo server di stampa invia uno scontrino.</summary>
    Private Sub ChiudiEStampa(f As Form, tasto As PictureBox)
        ' PictureBox has no PerformClick, so Clic raises OnClick through reflection.
        Clic(tasto)
        ' The window is expected to hide as part of the click itself, before any waiting.
        Assert.False(f.Visible)
        Assert.True(Attendi(Function() M.Visible AndAlso StampanteConnessa, 20), "Main non torna")
        ' Printing through Main's folder service proves Main works again after the child window
        ' closes.
        Stampa("ritorno")
    End Sub

    ''' <summary>Uno scontrino fatto dal programma: un file nella cartella servita da Main.</summary>
    Private Shared Sub Stampa(nome As String)
        Dim risp = Path.Combine(Cartella, "Cartella_LOG", "Response_" & nome & ".xml")
        ' A response left by an earlier run with the same name would end the wait at once, so it
        ' is deleted first.
        If File.Exists(risp) Then File.Delete(risp)
        ' Writing the .txt into Cartella_Stampa is what asks Main to print; the two lines are
        ' passed to it as they are.
        File.WriteAllText(Path.Combine(Cartella, "Cartella_Stampa", nome & ".txt"), "3/S/ACQUA//1/1.50/1////0/" & vbCrLf & "5/1/0////PC//" & vbCrLf)
        ' Done when the response exists and no .apes file with the same name remains in
        ' Cartella_Stampa; up to 60 s.
        Assert.True(Attendi(Function() File.Exists(risp) AndAlso Not File.Exists(Path.Combine(Cartella, "Cartella_Stampa", nome & ".apes")), 60), "il file non è stato stampato")
        ' The predicate is always False, so this only keeps pumping window messages for about one
        ' second before the response is read.
        Attendi(Function() False, 1)
        ' Spaces are removed and the text is uppercased, so the check does not depend on the
        ' spacing or case of the ESITO element.
        Assert.Contains("<ESITO>OK</ESITO>", File.ReadAllText(risp).Replace(" ", "").ToUpper)
    End Sub

    ''' <summary>Apre la finestra collegata al tramite (PortaUDP è anche la porta TCP delle finestre).</summary>
    Private Function ConGuasti(apri As Func(Of Form)) As Form
        ' PortaUDP points at the proxy only while the window opens; Finally restores it even if
        ' opening fails. DFGE_codice_51 relies on the window still going through the proxy after
        ' this.
        PortaUDP = PortaTramite()
        Try
            Return apri()
        Finally
            PortaUDP = Porta
        End Try
    End Function

    ' ------------------------------------------------------------------ DFGE

    <Fact>
    Public Sub DFGE_si_apre_da_Main_con_ultima_chiusura_e_numero_DFGE()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   Assert.False(M.Visible)
                   ' The stub's last closure is number 3, dated yesterday, and the label's date is
                   ' formatted as dd/MM/yyyy.
                   Assert.StartsWith("Ultima Chiusura Fiscale numero 3 del " & Date.Today.AddDays(-1).ToString("dd/MM/yyyy") & " ore ", d.Label4.Text)
                   Assert.EndsWith(":00 - DFGE numero 1", d.Label4.Text)
                   Assert.Equal(3D, d.NumericUpDown4.Value)
                   ' Two document types with the new firmware; DFGE_vecchio_firmware expects five
                   ' with the old one.
                   Assert.Equal(2, d.ComboBox1.Items.Count)
                   Assert.Empty(Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_ricerca_per_chiusura_elenca_i_documenti_e_mostra_il_primo()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   d.RadioButton1.Checked = True
                   d.NumericUpDown4.Value = 2
                   d.Button77.PerformClick()
                   ' Searching by closure 2 lists its three receipts, then the daily closure as
                   ' document 4, then the TUTTI I DOCUMENTI entry, and shows the first receipt.
                   Assert.Equal({"Scontrino: 1 - Chiusura 2", "Scontrino: 2 - Chiusura 2", "Scontrino: 3 - Chiusura 2",
                                 "Chiusura Giornaliera: 2 - Documento: 4", "TUTTI I DOCUMENTI"}, Voci(d.ListBox2))
                   Assert.Contains("ACQUA NATURALE", String.Join("|", Voci(d.ListBox1)))
                   Assert.Contains("DOCUMENTO N. 0002-0001", Voci(d.ListBox1))
                   ' Object array: document number, closure number and ComboBox1 index. A receipt
                   ' selects index 1; the closure entry in the next test selects index 0.
                   Assert.Equal({"1", "2", 1}, {d.TextBox1.Text, d.TextBox2.Text, d.ComboBox1.SelectedIndex})
                   Assert.Empty(Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_documento_scelto_e_TUTTI_I_DOCUMENTI_si_mostrano()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   d.Button77.PerformClick()
                   ' Button77 with the default closure 3 lists the same layout, so index 3 is
                   ' closure 3's daily closure.
                   d.ListBox2.SelectedIndex = 3
                   Assert.Equal("CHIUSURA GIORNALIERA", Voci(d.ListBox1)(0))
                   Assert.DoesNotContain("DOCUMENTO N. 0003-0001", Voci(d.ListBox1))
                   Assert.Equal({"4", "3", 0}, {d.TextBox1.Text, d.TextBox2.Text, d.ComboBox1.SelectedIndex})
                   d.ListBox2.SelectedIndex = 1
                   Assert.Contains("DOCUMENTO N. 0003-0002", Voci(d.ListBox1))
                   Assert.DoesNotContain("CHIUSURA GIORNALIERA", Voci(d.ListBox1))
                   ' Selecting TUTTI I DOCUMENTI shows every document and clears the number
                   ' fields, with no type selected (-1).
                   d.ListBox2.SelectedIndex = 4
                   Dim tutti = Voci(d.ListBox1)
                   Assert.True({"DOCUMENTO N. 0003-0001", "DOCUMENTO N. 0003-0003", "CHIUSURA GIORNALIERA"}.All(Function(x) tutti.Contains(x)))
                   Assert.Equal({"", "", -1}, {d.TextBox1.Text, d.TextBox2.Text, d.ComboBox1.SelectedIndex})
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_ricerca_per_data_elenca_i_documenti_e_rifiuta_piu_di_5_giorni()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   d.RadioButton2.Checked = True
                   ' A range from five days ago to today is rejected with a message and nothing is
                   ' listed.
                   d.DateTimePicker1.Value = Date.Today.AddDays(-5)
                   d.DateTimePicker2.Value = Date.Today
                   d.Button77.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Il periodo di ricerca può essere massimo di 4 giorni!"}, Messaggi)
                   Assert.Empty(d.ListBox2.Items)
                   Messaggi.Clear()
                   ' Two days ago to yesterday covers closures 2 and 3, listed in closure order,
                   ' each followed by its daily closure.
                   d.DateTimePicker1.Value = Date.Today.AddDays(-2)
                   d.DateTimePicker2.Value = Date.Today.AddDays(-1)
                   d.Button77.PerformClick()
                   Assert.Equal({"Scontrino: 1 - Chiusura 2", "Scontrino: 2 - Chiusura 2", "Scontrino: 3 - Chiusura 2", "Chiusura Giornaliera: 2 - Documento: 4",
                                 "Scontrino: 1 - Chiusura 3", "Scontrino: 2 - Chiusura 3", "Scontrino: 3 - Chiusura 3", "Chiusura Giornaliera: 3 - Documento: 4",
                                 "TUTTI I DOCUMENTI"}, Voci(d.ListBox2))
                   Assert.Contains("DOCUMENTO N. 0002-0001", Voci(d.ListBox1))
                   Assert.Empty(Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_ricerca_della_giornata_aperta_elenca_lo_scontrino_stampato()
        Pronto()
        Esegui(Sub()
                   ' Prints a receipt first, so the open day holds exactly one document for
                   ' RadioButton3 to find.
                   Stampa("giornata")
                   Dim d = ApriDFGE()
                   d.RadioButton3.Checked = True
                   d.Button77.PerformClick()
                   Assert.Empty(Messaggi)
                   Assert.Contains("Scontrino: 1 - DAY OPEN", Voci(d.ListBox2))
                   Assert.Contains("ACQUA", String.Join("|", Voci(d.ListBox1)))
                   Assert.Equal({"1", "DAY OPEN"}, {d.TextBox1.Text, d.TextBox2.Text})
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_visualizza_il_documento_dalla_stampante()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   d.Button77.PerformClick()
                   d.ListBox2.SelectedIndex = 1
                   ' Emptied first, so the document shown can only come from Button3's request to
                   ' the printer.
                   d.ListBox1.Items.Clear()
                   d.Button3.PerformClick()
                   ' Button3 asks for confirmation; Risposta is Yes, so the document is then read.
                   Assert.Equal({"ATTENZIONE!! Si conferma la visualizzazione del Documento Fiscale numero 2 della Chiusura Giornaliera numero 3?"}, Messaggi)
                   Assert.Contains("DOCUMENTO N. 0003-0002", Voci(d.ListBox1))
                   Assert.DoesNotContain("DOCUMENTO N. 0003-0001", Voci(d.ListBox1))
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_ristampa_il_documento()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   d.Button77.PerformClick()
                   d.ListBox2.SelectedIndex = 2
                   d.Button1.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Si conferma la ristampa del Documento Fiscale numero 3 della Chiusura Giornaliera numero 3?",
                                 "ATTENZIONE!! Ristampa del documento eseguita con successo!"}, Messaggi)
                   ' un numero incollato con una lettera in mezzo, poi uno oltre l'intero: avvisi, nulla si ristampa
                   Messaggi.Clear()
                   ' A non-digit in the text is rejected with a message and the box is emptied.
                   d.TextBox1.Text = "1a2"
                   Assert.Equal("", d.TextBox1.Text)
                   ' Eleven digits is more than an Integer holds; Button1 then reports a missing
                   ' document number and reprints nothing.
                   d.TextBox1.Text = "99999999999"
                   d.Button1.PerformClick()
                   Assert.Equal({"ATTENZIONE! I caratteri consentiti sono da 0 a 9!", "ATTENZIONE!! Inserire il numero del Documento!"}, Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_esporta_il_documento_su_file_txt()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   d.Button77.PerformClick()
                   Dim nome = Path.Combine(Cartella, "esportato.txt")
                   ' The timer must be started before Button2 opens the modal save dialog, since
                   ' PerformClick returns only after the dialog closes.
                   Salva(d.SaveFileDialog1, nome)
                   d.Button2.PerformClick()
                   Assert.Equal("ATTENZIONE!! Esportazione Documento su file TXT eseguita con successo!", Messaggi.Last)
                   Assert.Contains("DOCUMENTO N. 0003-0001", File.ReadAllText(nome))
                   ' The file must match the list line for line, each line ending in CRLF.
                   Assert.Equal(String.Concat(d.ListBox1.Items.Cast(Of Object).Select(Function(x) x.ToString & vbCrLf)), File.ReadAllText(nome))
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_chiusura_riporta_Main_collegato()
        Pronto()
        Esegui(Sub() ChiudiEStampa(ApriDFGE(), Global.telreRio.My.MyProject.Forms.DFGE.PictureBox2))
    End Sub

    <Fact>
    Public Sub DFGE_ricerche_rifiutate_con_il_loro_messaggio()
        Pronto()
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   ' Three rejected searches in order: closure 0, closure 4 (above the last, 3),
                   ' and an end date before the start date.
                   d.NumericUpDown4.Value = 0
                   d.Button77.PerformClick()
                   d.NumericUpDown4.Value = 4
                   d.Button77.PerformClick()
                   d.RadioButton2.Checked = True
                   d.DateTimePicker1.Value = Date.Today
                   d.DateTimePicker2.Value = Date.Today.AddDays(-1)
                   d.Button77.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Indicare un Numero di Chiusura Fiscale valido!",
                                 "ATTENZIONE!! Il numero di Chiusura Fiscale non può essere superiore a 3 che è l'ultima chiusura della stampante!",
                                 "ATTENZIONE!! La Data di fine ricerca non può essere minore della Data di inizio ricerca!"}, Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_codice_51_chiude_la_lettura_senza_errore_53_e_un_errore()
        Pronto()
        Esegui(Sub()
                   ' 51: nessun dato nel periodo, elenco vuoto e nessun errore (52, la fine dei dati, chiude le altre ricerche).
                   Dim d = ApriDFGE()
                   ' A range 18 to 20 days back, before any closure in the stub.
                   d.RadioButton2.Checked = True
                   d.DateTimePicker1.Value = Date.Today.AddDays(-20)
                   d.DateTimePicker2.Value = Date.Today.AddDays(-18)
                   d.Button77.PerformClick()
                   Assert.Empty(Messaggi)
                   Assert.Empty(d.ListBox2.Items)
                   ' DFGE is closed and reopened through the proxy, because the fault only applies
                   ' to connections that go through it.
                   Clic(d.PictureBox2)
                   ' Guasti keys match the start of a command after its leading slashes are
                   ' removed; the first matching key's text replaces the stub's reply.
                   Guasti.Clear() : Guasti("*//10/") = "53/00/00/"
                   d = CType(ConGuasti(AddressOf ApriDFGE), DFGE)
                   d.Button77.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Codice: 83 - Impostare il limite per leggere i dati SD. Si prega di riprovare..."}, Messaggi)
                   Assert.Empty(d.ListBox2.Items)
               End Sub)
    End Sub

    <Fact>
    Public Sub DFGE_vecchio_firmware_record_tag_e_ricerche()
        Pronto("old")
        Esegui(Sub()
                   Dim d = ApriDFGE()
                   Assert.Equal(5, d.ComboBox1.Items.Count)
                   d.Button77.PerformClick()
                   ' With the old firmware the daily closure comes first in the list, then the
                   ' receipts.
                   Assert.Equal({"Chiusura Giornaliera: 3", "Scontrino: 1 - Chiusura 3", "Scontrino: 2 - Chiusura 3", "Scontrino: 3 - Chiusura 3",
                                 "TUTTI I DOCUMENTI"}, Voci(d.ListBox2))
                   Assert.Equal("CHIUSURA GIORNALIERA", Voci(d.ListBox1)(0))
                   d.ListBox2.SelectedIndex = 2
                   Assert.Contains("DOCUMENTO N. 0003-0002", Voci(d.ListBox1))
                   d.ListBox2.SelectedIndex = 4
                   Assert.True({"DOCUMENTO N. 0003-0001", "DOCUMENTO N. 0003-0003", "CHIUSURA GIORNALIERA"}.All(Function(x) Voci(d.ListBox1).Contains(x)))
                   d.ListBox2.SelectedIndex = 1
                   d.ListBox1.Items.Clear()
                   d.Button3.PerformClick()
                   Assert.Contains("DOCUMENTO N. 0003-0001", Voci(d.ListBox1))
                   ' Per data gli stessi record; giornata vuota dopo la ripartenza.
                   d.RadioButton2.Checked = True
                   d.DateTimePicker1.Value = Date.Today.AddDays(-1)
                   d.Button77.PerformClick()
                   Assert.Equal(5, d.ListBox2.Items.Count)
                   Messaggi.Clear()
                   d.RadioButton3.Checked = True
                   d.Button77.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Nessuno Scontrino o Fattura o Nota di Credito è al momento presente nella giornata aperta!"}, Messaggi)
               End Sub)
    End Sub

    ' ------------------------------------------------------------------ Trasmissioni Lotteria

    Private Shared Function Righe(l As TXlotteria_G100) As List(Of String)
        ' Joins each row's cell values with ";"; empty cells give nothing between separators,
        ' hence the trailing ";;" for untransmitted rows.
        Return l.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(";", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList()
    End Function

    Private Shared Sub Cerca(l As TXlotteria_G100, filtro As RadioButton)
        ' Every search covers closures 1 to 3 with the chosen filter, and clears messages so
        ' Messaggi.Last is the search's own result.
        l.NumericUpDown4.Value = 1
        l.NumericUpDown1.Value = 3
        filtro.Checked = True
        Messaggi.Clear()
        l.Button3.PerformClick()
    End Sub

    <Fact>
    Public Sub Lotteria_si_apre_da_Main_con_ultima_chiusura()
        Pronto()
        Esegui(Sub()
                   Dim l = ApriLotteria()
                   Assert.False(M.Visible)
                   Assert.Equal({3D, 3D}, {l.NumericUpDown4.Value, l.NumericUpDown1.Value})
                   Assert.Empty(Messaggi)
               End Sub)
    End Sub

    <Fact>
    Public Sub Lotteria_ricerca_elenca_i_file_con_i_filtri()
        Pronto()
        Esegui(Sub()
                   Dim l = ApriLotteria()
                   ' g(n) is the date of file n, today minus (4 - n): file 3 is yesterday and file
                   ' 1 is three days ago.
                   Dim g = Function(n As Integer) Date.Today.AddDays(n - 4).ToString("dd/MM/yyyy")
                   ' A transmitted row: file date, status, transmission date, then "L" + yyMMdd +
                   ' n padded to five digits; for n = 2 the suffix is "00002".
                   Dim tx = Function(n As Integer) g(n) & ";Trasmissione OK;" & g(n) & ";L" & Date.Today.AddDays(n - 4).ToString("yyMMdd") & n.ToString("00000")
                   ' RadioButton3 lists all three files, RadioButton4 only the transmitted ones (1
                   ' and 2), RadioButton5 only file 3, and RadioButton6 none.
                   Cerca(l, l.RadioButton3)
                   Assert.Equal({"1;" & tx(1), "2;" & tx(2), "3;" & g(3) & ";Non trasmesso;;"}, Righe(l))
                   Assert.Equal("3", l.Label5.Text)
                   Assert.StartsWith("ATTENZIONE!! Ricerca file Lotteria per Azzeramento eseguita con successo. I file", Messaggi.Last)
                   Cerca(l, l.RadioButton4)
                   Assert.Equal({"1;" & tx(1), "2;" & tx(2)}, Righe(l))
                   Cerca(l, l.RadioButton5)
                   Assert.Equal({"3;" & g(3) & ";Non trasmesso;;"}, Righe(l))
                   Cerca(l, l.RadioButton6)
                   Assert.Empty(Righe(l))
                   Assert.EndsWith("Nessuna file Lotteria trovato per la selezione inserita.", Messaggi.Last)
               End Sub)
    End Sub

    <Fact>
    Public Sub Lotteria_esporta_l_elenco_su_csv()
        Pronto()
        Esegui(Sub()
                   Dim l = ApriLotteria()
                   Cerca(l, l.RadioButton5)
                   Dim nome = Path.Combine(Cartella, "lotteria.csv")
                   Salva(l.SaveFileDialog1, nome)
                   l.Button6.PerformClick()
                   Assert.Equal("ATTENZIONE!! Elenco File Lotteria salvato con successo in file CSV.", Messaggi.Last)
                   ' The header and the row each end with ";" before CRLF, one more separator than
                   ' the columns need.
                   Assert.Equal("AZZERAMENTO;DATA FILE LOTTERIA;STATO TRASMISSIONE;DATA TRASMISSIONE;ID TRASMISSIONE;" & vbCrLf &
                                "3;" & Date.Today.AddDays(-1).ToString("dd/MM/yyyy") & ";Non trasmesso;;;" & vbCrLf, File.ReadAllText(nome))
               End Sub)
    End Sub

    <Fact>
    Public Sub Lotteria_scarica_e_salva_il_file_scelto_con_la_sua_data()
        Pronto()
        Esegui(Sub()
                   Dim l = ApriLotteria()
                   Dim cartellaXml = Path.Combine(Cartella, "XML_Lotteria", Matricola)
                   ' Deleted first, so the listing below holds only the files saved by this test.
                   If Directory.Exists(cartellaXml) Then Directory.Delete(cartellaXml, True)
                   Cerca(l, l.RadioButton3)
                   ' Row 0 (file 1, transmitted) saves a TX file and an Esito file; row 2 (file 3)
                   ' saves only a NOTX file, giving three files in ordinal name order.
                   For Each r In {0, 2}
                       l.DataGridView1.CurrentCell = l.DataGridView1(0, r)
                       Messaggi.Clear()
                       l.Button1.PerformClick()
                       Assert.StartsWith("ATTENZIONE!! E' richiesta la lettura e il salvataggio del file XML DCL10", Messaggi(0))
                       Assert.Contains("eseguito con successo", Messaggi(1))
                   Next
                   Dim d1 = Date.Today.AddDays(-3).ToString("yyyy-MM-dd"), d3 = Date.Today.AddDays(-1).ToString("yyyy-MM-dd")
                   Assert.Equal({"lotteria_DCL10_1_01_Esito_" & d1 & ".xml", "lotteria_DCL10_1_01_TX_" & d1 & ".xml", "lotteria_DCL10_3_01_NOTX_" & d3 & ".xml"},
                                Directory.GetFiles(cartellaXml).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
                   Assert.Contains("<Progressivo>1</Progressivo>", File.ReadAllText(Path.Combine(cartellaXml, "lotteria_DCL10_1_01_TX_" & d1 & ".xml")))
                   Assert.Contains("<Esito>AC</Esito>", File.ReadAllText(Path.Combine(cartellaXml, "lotteria_DCL10_1_01_Esito_" & d1 & ".xml")))
                   Assert.Contains("<Progressivo>3</Progressivo>", File.ReadAllText(Path.Combine(cartellaXml, "lotteria_DCL10_3_01_NOTX_" & d3 & ".xml")))
                   ' Un file che non si può scrivere (una cartella col suo nome) è detto, non dato per salvato.
                   File.Delete(Path.Combine(cartellaXml, "lotteria_DCL10_3_01_NOTX_" & d3 & ".xml"))
                   ' A directory with the file's name makes the write fail; row 2 is still
                   ' selected, so Button1 tries that file again.
                   Directory.CreateDirectory(Path.Combine(cartellaXml, "lotteria_DCL10_3_01_NOTX_" & d3 & ".xml"))
                   Messaggi.Clear()
                   l.Button1.PerformClick()
                   Assert.Equal("Attenzione!! Errore durante il salvataggio del file XML DCL10 Lotteria dell'Azzeramento 3! Si prega di riprovare...", Messaggi.Last)
               End Sub)
    End Sub

    ''' <summary>Scarica il file della riga scelta dopo la ricerca di tutti i file: il messaggio di successo e il file salvato.</summary>
    Private Shared Sub Scarica(l As TXlotteria_G100, riga As Integer, nome As String)
        Dim cartellaXml = Path.Combine(Cartella, "XML_Lotteria", Matricola)
        ' Same clean start as the test above, so the only file is the one downloaded here.
        If Directory.Exists(cartellaXml) Then Directory.Delete(cartellaXml, True)
        Cerca(l, l.RadioButton3)
        Assert.Equal({"1", "2", "3"}, Righe(l).Select(Function(r) r.Split(";"c)(0)))
        l.DataGridView1.CurrentCell = l.DataGridView1(0, riga)
        Messaggi.Clear()
        l.Button1.PerformClick()
        Assert.Contains("eseguito con successo", Messaggi.Last)
        ' Row r holds file r + 1, so the saved XML must carry that progressive number.
        Assert.Contains("<Progressivo>" & (riga + 1) & "</Progressivo>", File.ReadAllText(Path.Combine(cartellaXml, nome)))
    End Sub

    <Fact>
    Public Sub Lotteria_via_UDP_legge_l_ultima_chiusura_cerca_e_scarica()
        Pronto(commType:=2)
        Esegui(Sub()
                   Dim l = ApriLotteria()
                   Assert.Equal({3D, 3D}, {l.NumericUpDown4.Value, l.NumericUpDown1.Value})
                   Scarica(l, 2, "lotteria_DCL10_3_01_NOTX_" & Date.Today.AddDays(-1).ToString("yyyy-MM-dd") & ".xml")
               End Sub)
    End Sub

    <Fact>
    Public Sub Lotteria_vecchio_firmware_scarica_il_file_fino_al_52()
        Pronto("old")
        Esegui(Sub() Scarica(ApriLotteria(), 0, "lotteria_DCL10_1_01_TX_" & Date.Today.AddDays(-3).ToString("yyyy-MM-dd") & ".xml"))
    End Sub

    <Fact>
    Public Sub Lotteria_chiusura_riporta_Main_collegato()
        Pronto()
        Esegui(Sub() ChiudiEStampa(ApriLotteria(), Global.telreRio.My.MyProject.Forms.TXlotteria_G100.PictureBox2))
    End Sub

    <Fact>
    Public Sub Lotteria_codici_51_59_e_53_nella_ricerca_e_nello_scarico()
        Pronto()
        Esegui(Sub()
                   ' La chiusura 3 dice di avere due righe, e la seconda risponde 51: la ricerca finisce senza errore.
                   Guasti.Clear() : Guasti("z/2/0/4/") = "51/00/00/" : Guasti("z/3/0/4/") = "00/00/02/3/010126/1///2/"
                   Dim l = CType(ConGuasti(AddressOf ApriLotteria), TXlotteria_G100)
                   Cerca(l, l.RadioButton3)
                   Assert.Equal({"1", "3"}, Righe(l).Select(Function(r) r.Split(";"c)(0)))
                   Assert.StartsWith("ATTENZIONE!! Ricerca file Lotteria per Azzeramento eseguita con successo.", Messaggi.Last)
                   For Each c In {"51", "59", "53"}
                       Guasti.Clear() : Guasti(If(c = "53", "*/", ",/101/")) = c & "/00/00/"
                       Messaggi.Clear()
                       l.Button1.PerformClick()
                       Assert.Equal(2, Messaggi.Count)
                       Assert.Equal(If(c = "51", "Attenzione!! Nessun file Lotteria per l'Azzeramento 1!",
                                    If(c = "59", "Attenzione!! Errore di impostazione del range di ricerca!",
                                       "Attenzione!! Richiesta del file XML DCL10 non riuscita! Si prega di riprovare...")), Messaggi(1))
                   Next
                   ' Cleared so no substituted reply is left behind for later tests that use the
                   ' proxy.
                   Guasti.Clear()
               End Sub)
    End Sub

End Class
