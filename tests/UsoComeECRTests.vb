' Uso come ECR, aperto da Button208 di Main col firmware vecchio (col nuovo Main apre la pagina web)
' contro la stampante sostitutiva. La finestra parla con la stampante attraverso un tramite che annota i comandi
' (Z, X, tasti e codice lotteria non mostrano nulla) e può sostituirne le risposte. A fine classe la stampante
' torna al firmware nuovo, riletto da Main.
Imports System.Net.Sockets
Imports System.Reflection
Imports telreRio

''' <summary>
''' xUnit creates one FirmwareNuovoAllaFine before the first test of this class and disposes it
''' after the last one. Every test can then start from Pronto with the old firmware, in any order,
''' and the class still ends with the new firmware loaded and Main reconnected.
''' </summary>
Public Class UsoComeECRTests
    Implements IClassFixture(Of UsoComeECRTests.FirmwareNuovoAllaFine)

    ''' <summary>A fine classe torna il firmware nuovo.</summary>
    Public Class FirmwareNuovoAllaFine
        Implements IDisposable
        ''' <summary>
        ''' Takes the same path as each test's setup but asks for "new". Since ModelloNewFW then
        ''' differs from the requested firmware, Pronto stops Main and makes it reread the printer
        ''' before returning.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Pronto("new")
        End Sub
    End Class


    ''' <summary>
    ''' Read on every access through the VB default form instance, so Campo and all the helpers
    ''' below act on the same Main that the tests click and inspect.
    ''' </summary>
    Private Shared ReadOnly Property M As Main
        Get
            Return Global.telreRio.My.MyProject.Forms.Main
        End Get
    End Property
    ''' <summary>
    ''' Matches the date shown in the confirmation messages: two-digit day and month and a
    ''' four-digit year, separated by slashes. Giorno holds the same digits without separators, as
    ''' they appear inside the "-/" and "+/" commands.
    ''' </summary>
    Private Shared ReadOnly Oggi As String = Date.Today.ToString("dd/MM/yyyy")
    Private Shared ReadOnly Giorno As String = Date.Today.ToString("ddMMyyyy")

    ''' <summary>
    ''' Reads a private instance field of Main by reflection, and the caller converts the boxed
    ''' value with CBool. A name that does not match a declared field makes GetField return Nothing,
    ''' and GetValue then throws.
    ''' </summary>
    Private Shared Function Campo(nome As String) As Object
        Return GetType(Main).GetField(nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(M)
    End Function

    ''' <summary>Main mostrato e collegato alla stampante col firmware fw (riletto come all'avvio), nessuna finestra figlia aperta.</summary>
    Private Shared Sub Pronto(Optional fw As String = "old")
        ' The steps that touch forms go through Esegui, while AvviaStampante between them is
        ' called directly.
        Esegui(Sub()
                   ' Points PortaUDP back at Porta, the port that InAscolto probes, undoing the
                   ' switch to PortaTramite made by Apri. A test that failed before reaching
                   ' Chiudi therefore does not leave the next one talking through the
                   ' intermediary.
                   PortaUDP = Porta
                   ' Documentazione windows are closed first, then every other open form from
                   ' Main's assembly except Main. ToList takes a snapshot because closing a form
                   ' removes it from Application.OpenForms while it is being enumerated.
                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) TypeOf x Is Documentazione).ToList() : f.Close() : Next
                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Assembly Is GetType(Main).Assembly AndAlso Not TypeOf x Is Main).ToList() : f.Close() : Next
               End Sub)
        ' Altro firmware, o server di stampa fermo (vedi Apri): come a un riavvio, Main ferma servizi e collegamento e rilegge la stampante.
        Dim rileggi As Boolean
        ' Only applies when Main is already shown; on the first call Main is hidden and is started
        ' further down instead. OrElse evaluates Attendi(Sano, 5) only when the firmware flag
        ' already matches, so a wrong firmware forces the reread without waiting.
        Esegui(Sub() rileggi = M.Visible AndAlso (ModelloNewFW <> (fw = "new") OrElse Not Attendi(AddressOf Sano, 5)))
        If rileggi Then Esegui(AddressOf FermaMain)
        ' Runs whether or not Main was stopped; InAscolto below then waits until the printer
        ' accepts TCP connections again.
        AvviaStampante(fw)
        Esegui(Sub()
                   ' La richiesta dei dati iniziali, se la stampante non risponde ancora, è abbandonata senza riprovare.
                   Assert.True(Attendi(AddressOf InAscolto, 30), "la stampante non parte")
                   If rileggi Then RileggiStampante()
                   ' In a single-line If the colon keeps both statements under the condition, so
                   ' ScriviIni(3) and Show run only while Main has never been shown.
                   If Not M.Visible Then ScriviIni(3) : M.Show()
                   ' Waits until Sano holds and ModelloNewFW matches the request; for example,
                   ' Pronto("new") needs ModelloNewFW to be True.
                   Assert.True(Attendi(Function() Sano() AndAlso ModelloNewFW = (fw = "new"), 60), "Main non collegato")
               End Sub)
        ' Every test starts with no recorded messages, message boxes answered Yes by default, and
        ' no substituted printer replies left by an earlier test.
        Messaggi.Clear() : Risposta = MsgBoxResult.Yes : Guasti.Clear()
    End Sub

    ''' <summary>Main collegato, coi dati iniziali letti e il server di stampa in corso.</summary>
    Private Shared Function Sano() As Boolean
        ' All four conditions must hold together: printer connected, the initial-data request
        ' completed and no longer running, and Importa still busy. Pronto polls this both to
        ' decide whether to reread and to decide when Main is ready.
        Return StampanteConnessa AndAlso CBool(Campo("RichiestaDatiIniziali")) AndAlso Not CBool(Campo("RichiestaDatiInCorso")) AndAlso M.Importa.IsBusy
    End Function

    Private Shared Function InAscolto() As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", Porta)
            End Using
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>Apre Uso come ECR da Button208 di Main (ripremuto mentre Main serve la cartella), collegata al tramite.</summary>
    Private Shared Function Apri() As UsoComeECR
        ' Set before the click, so the window's traffic goes through the intermediary from which
        ' Inviati collects the commands.
        PortaUDP = PortaTramite()
        ' Each poll presses Button208 again while Main is still visible, because one press may not
        ' be enough. The loop stops as soon as Main hides, so the button is never pressed once the
        ' window has opened.
        Assert.True(Attendi(Function()
                                If M.Visible Then M.Button208.PerformClick()
                                Return Not M.Visible
                            End Function, 20), "Button208 non apre Uso come ECR")
        Dim u = Global.telreRio.My.MyProject.Forms.UsoComeECR
        Assert.True(u.Visible)
        ' Se CheckCodaServer finisce il suo giro mentre Button208 ferma Importa, RiavviaServizio (Main.37) lo riavvia e
        ' riaccende Timer_Check: Main riprende a stampare e interrogare la stampante a finestra aperta, e al ritorno
        ' (ImportaAttivo già True, CodaPausata resta True) il server di stampa resta fermo.
        Assert.False(ImportaAttivo, "Button208 ha incrociato il riavvio del server di stampa di CheckCodaServer")
        ' Exactly one message is expected, the pause warning, and it is accepted because Pronto
        ' left Risposta at Yes.
        Assert.Equal({"ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, il server sarà riavviato alla chiusura della finestra Uso come ECR. Si vuole proseguire?"}, Messaggi)
        ' Discards the commands sent while opening, so each test's Inviati sees only what its own
        ' clicks produced.
        Messaggi.Clear() : Inviati()
        Return u
    End Function

    ''' <summary>Chiude la finestra dal suo tasto: Main torna visibile e collegato.</summary>
    Private Shared Sub Chiudi(u As UsoComeECR, Optional tasto As Control = Nothing)
        ' Restored before the click, so Main reconnects straight to Porta when it shows again.
        PortaUDP = Porta
        ' PictureBox2 is the default close control; a caller can pass another one, such as
        ' Button10.
        Clic(If(tasto, u.PictureBox2))
        Assert.False(u.Visible)
        Assert.True(Attendi(Function() M.Visible AndAlso StampanteConnessa, 20), "Main non torna collegato")
    End Sub

    ''' <summary>I comandi giunti alla stampante dall'ultima chiamata.</summary>
    Private Shared Function Inviati() As String()
        ' Locked on Comandi itself, so copying and clearing happen as one step. A command recorded
        ' at the same moment is neither lost nor returned twice.
        SyncLock Comandi
            Dim l = Comandi.ToArray()
            Comandi.Clear()
            Return l
        End SyncLock
    End Function

    ''' <summary>Un file stampato dal server di stampa di Main: il testo della sua Response.</summary>
    Private Shared Function Stampa(nome As String, ParamArray righe() As String) As String
        ' Deleted first, so a Response left by an earlier run with the same name cannot satisfy
        ' the wait below.
        Dim risp = Path.Combine(Cartella, "Cartella_LOG", "Response_" & nome & ".xml")
        File.Delete(risp)
        ' Lines are joined with CRLF and closed by a final CRLF; Vendita's four lines give a file
        ' of four CRLF-terminated lines.
        File.WriteAllText(Path.Combine(Cartella, "Cartella_Stampa", nome & ".txt"), String.Join(vbCrLf, righe) & vbCrLf)
        ' A file counts as printed only when three things hold together: its Response exists, the
        ' .apes file with the same name is gone, and Main's FileInStampa field is False.
        Assert.True(Attendi(Function() File.Exists(risp) AndAlso Not File.Exists(Path.Combine(Cartella, "Cartella_Stampa", nome & ".apes")) AndAlso
                                Not CBool(Campo("FileInStampa")), 60), "il file non è stato stampato")
        ' The condition never becomes true, so this only pauses for the full timeout before the
        ' Response is read.
        Attendi(Function() False, 1)
        Dim x = File.ReadAllText(risp)
        ' A printing error fails here instead of returning a Response without OK.
        Assert.Contains("<ESITO>OK</ESITO>", x)
        Return x
    End Function
    ''' <summary>
    ''' Returns the text between the first opening tag with that name and the next "&lt;". For
    ''' example, "&lt;N&gt;41&lt;/N&gt;" with nome "N" gives "41"; a missing tag leaves no element
    ''' at index 1 and throws.
    ''' </summary>
    Private Shared Function Tag(xml As String, nome As String) As String
        Return xml.Split({"<" & nome & ">"}, StringSplitOptions.None)(1).Split("<"c)(0)
    End Function

    ''' <summary>Uno scontrino stampato dal programma: {chiusura, numero} letti dalla Response (X/ e i/).</summary>
    Private Shared Function Vendita(nome As String) As String()
        ' Prints one item and its payment, then the X/ and i/ queries whose answers fill the
        ' Response. The closure number is the last Z plus one, because the sale belongs to the
        ' closure still open: CMD_i_Z_NUMERO 41 gives "42".
        Dim x = Stampa(nome, "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//", "X/", "i/")
        Return {(CInt(Tag(x, "CMD_i_Z_NUMERO")) + 1).ToString, Tag(x, "CMD_X_ULTIMO_NUMERO_SCONTRINO")}
    End Function

    ''' <summary>Reso (1) o annullo (2): apre il pannello dal suo tasto e lo compila; "" lascia il campo vuoto.</summary>
    Private Shared Sub Compila(u As UsoComeECR, tipo As Integer, doc As RadioButton, chiusura As String, numero As String, Optional matricola As String = "",
                               Optional lotteria As String = "", Optional iva22 As String = "", Optional rep22 As String = "", Optional iva10 As String = "", Optional rep10 As String = "")
        ' Any tipo other than 1 opens the annullo panel, and the label check confirms which panel
        ' came up.
        If tipo = 1 Then u.Button14.PerformClick() Else u.Button15.PerformClick()
        Assert.True(u.Panel2.Visible)
        Assert.Equal(If(tipo = 1, "RESO MERCE", "ANNULLO"), u.Label5.Text)
        ' RadioButton1 selects a sale document and RadioButton2 a POS document, as the
        ' confirmation texts in the tests show.
        doc.Checked = True
        ' Every field is written, empty ones included, so reusing Compila on the same open panel
        ' clears whatever the previous call left there.
        u.TextBox5.Text = chiusura : u.TextBox4.Text = numero : u.TextBox6.Text = matricola : u.TextBox17.Text = lotteria
        ' Amounts are typed with a comma and reach the commands with a dot and two decimals:
        ' "1,50" becomes 1.50 and "3" becomes 3.00.
        u.TextBox8.Text = iva22 : u.TextBox13.Text = rep22 : u.TextBox7.Text = iva10 : u.TextBox12.Text = rep10
    End Sub

    ' ------------------------------------------------------------------ apertura, Z, X, tastiera, tasti

    <Fact>
    Public Sub Si_apre_da_Main_col_modello_e_il_firmware_della_stampante()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   Assert.Equal("telreRio versione 5.9.8 - Uso come ECR", u.Text)
                   ' The header labels are compared with Main's, while the firmware label has a
                   ' fixed expected text.
                   Assert.Equal({M.Label1.Text, M.Label2.Text, M.Label327.Text, "Versione FW: F069.30"}, {u.Label1.Text, u.Label2.Text, u.Label327.Text, u.Label223.Text})
                   Assert.False(u.Panel2.Visible OrElse u.Panel3.Visible OrElse u.Panel6.Visible OrElse u.Panel7.Visible)
                   Assert.Equal(7, u.ComboBox1.Items.Count)
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Chiusura_giornaliera_Z_dopo_la_conferma()
        Pronto()
        Esegui(Sub()
                   ' The Z number is read through a printed i/ query before the closure and again
                   ' after the window closes; 41 before must become "42" after.
                   Dim z = CInt(Tag(Stampa("ecr_z0", "i/"), "CMD_i_Z_NUMERO"))
                   Dim u = Apri()
                   u.Button4.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Si conferma l'invio alla stampante del comando di Chiusura giornaliera?"}, Messaggi)
                   ' The default Yes accepts the confirmation, so exactly one command is sent and
                   ' the button turns LightGray.
                   Assert.Equal({"x/7///"}, Inviati())
                   Assert.Equal(Drawing.Color.LightGray, u.Button4.BackColor)
                   Chiudi(u)
                   Assert.Equal((z + 1).ToString, Tag(Stampa("ecr_z1", "i/"), "CMD_i_Z_NUMERO"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Totali_venduto_X_solo_dopo_la_conferma()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' With No the question is still shown, but nothing is sent and the button keeps
                   ' its colour. The Yes click then repeats the question, which gives two
                   ' identical messages, and sends x/1/// once.
                   Risposta = MsgBoxResult.No
                   u.Button5.PerformClick()
                   Assert.Empty(Inviati())
                   Assert.NotEqual(Drawing.Color.LightGray, u.Button5.BackColor)
                   Risposta = MsgBoxResult.Yes
                   u.Button5.PerformClick()
                   Assert.Equal(2, Messaggi.Count)
                   Assert.True(Messaggi.All(Function(s) s = "ATTENZIONE!! Si conferma l'invio alla stampante del comando di Stampa dei Totali Venduto?"))
                   Assert.Equal({"x/1///"}, Inviati())
                   Assert.Equal(Drawing.Color.LightGray, u.Button5.BackColor)
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Tastiera_Hydra_e_generica_si_alternano_e_inviano_i_tasti()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   u.Button7.PerformClick()
                   Assert.True(u.Panel6.Visible AndAlso Not u.Panel3.Visible)
                   Assert.Equal("  Tastiera Hydra", u.Button7.Text)
                   ' The click on PictureBox14 in the Hydra panel and the one on Button26 in the
                   ' generic panel together send two key commands and show no message.
                   Clic(u.PictureBox14)
                   u.Button7.PerformClick()
                   Assert.True(u.Panel3.Visible AndAlso Not u.Panel6.Visible)
                   Assert.Equal("  Tastiera Generica Hydra", u.Button7.Text)
                   u.Button26.PerformClick()
                   Assert.Equal({")/17/1/", ")/118/0/"}, Inviati())
                   Assert.Empty(Messaggi)
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Programmazione_tasti_legge_e_scrive_solo_se_serve()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' Button9 is clicked twice: the first click reads key 29 and writes it, and the
                   ' second only reads it, finding it already programmed. Each read B/ is paired
                   ' with the G/ write that follows it; Button11, the restore, reads key 29 and
                   ' then writes keys 29 and 4.
                   For Each b In {u.Button9, u.Button9, u.Button8, u.Button12, u.Button13, u.Button11}
                       b.PerformClick()
                   Next
                   Assert.Equal({"B/29/0/", "G/29/1/0/48/", "B/29/0/", "B/4/0/", "G/4/1/0/45/", "B/25/", "G/25/1/0/45/", "B/17/", "G/17/1/0/48/",
                                 "B/29/0/", "G/29/1/0/58/", "G/4/1/0/47/"}, Inviati())
                   ' Messages alternate between confirmation and outcome, so the odd indexes hold
                   ' the six outcomes. The second Button9 click also reports success.
                   Assert.Equal(Enumerable.Repeat("ATTENZIONE!! Programmazione tasto eseguita con successo!", 5).Concat({"ATTENZIONE!! Programmazione di ripristino tasti eseguita con successo!"}),
                                Messaggi.Where(Function(x, i) i Mod 2 = 1))
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Programmazione_tasti_non_riuscita_se_la_stampante_rifiuta_la_lettura()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' Every command starting with B/ gets this substituted reply, so no key read
                   ' succeeds.
                   Guasti("B/") = "10/00/00/"
                   ' The messages follow the click order: Button9 for ANNULLO on PREZZO PLU,
                   ' Button8 for RESO MERCE on FATTURA, Button11 for the restore, Button12 for
                   ' RESO MERCE on RESO MERCE and Button13 for ANNULLO on ANNUL.
                   For Each b In {u.Button9, u.Button8, u.Button11, u.Button12, u.Button13}
                       b.PerformClick()
                   Next
                   Assert.Equal({"ATTENZIONE!! Si conferma la programmazione della funzione di ANNULLO sul tasto PREZZO PLU?",
                                 "ATTENZIONE!! Programmazione ANNULLO su tasto PREZZO PLU non riuscita! Si prega di riprovare...",
                                 "ATTENZIONE!! Si conferma la programmazione della funzione di RESO MERCE sul tasto FATTURA?",
                                 "ATTENZIONE!! Programmazione RESO MERCE su tasto FATTURA non riuscita! Si prega di riprovare...",
                                 "ATTENZIONE!! Si conferma il ripristino della programmazione dei tasti FATTURA e PREZZO PLU?",
                                 "ATTENZIONE!! Programmazione di ripristino tasti non riuscita! Si prega di riprovare...",
                                 "ATTENZIONE!! Si conferma la programmazione della funzione RESO MERCE sul tasto RESO MERCE?",
                                 "ATTENZIONE!! Programmazione RESO MERCE su tasto RESO MERCE non riuscita! Si prega di riprovare...",
                                 "ATTENZIONE!! Si conferma la programmazione della funzione ANNULLO sul tasto ANNUL.?",
                                 "ATTENZIONE!! Programmazione ANNULLO su tasto ANNUL. non riuscita! Si prega di riprovare..."}, Messaggi)
                   ' Each failed read stops its button before any write is sent.
                   Assert.DoesNotContain(Inviati(), Function(c) c.StartsWith("G/"))
                   Chiudi(u)
               End Sub)
    End Sub

    ' ------------------------------------------------------------------ reso merce

    <Fact>
    Public Sub Reso_di_una_vendita_locale_col_codice_lotteria()
        Pronto()
        Esegui(Sub()
                   ' A real sale is printed first, so the reso refers to a closure and document
                   ' number that exist on the printer.
                   Dim v = Vendita("ecr_reso")
                   Dim u = Apri()
                   Compila(u, 1, u.RadioButton1, v(0), v(1), lotteria:="ABCD1234", iva22:="1,50", rep22:="1")
                   u.Button19.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Si conferma il RESO MERCE del documento di vendita numero " & v(1) & " del " & Oggi & " della Chiusura Fiscale numero " & v(0) & "?",
                                 "ATTENZIONE!! Invio comandi per RESO MERCE eseguito con successo!"}, Messaggi)
                   ' For a local sale the lottery code travels inside the "-/" header after an
                   ' empty serial-number field. It is followed by one item line for the 22% rate
                   ' and the closing command.
                   Assert.Equal({"-/" & Giorno & "/" & v(0) & "/" & v(1) & "//ABCD1234//", "3/N/RESO PER IVA 22%//1.00/1.50/1/22///", "5/1/0////"}, Inviati())
                   ' Panel2 closes after a successful send.
                   Assert.False(u.Panel2.Visible)
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Reso_di_una_vendita_di_altra_stampante_e_di_un_documento_POS()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' With a serial number from another printer, the header carries the serial and
                   ' the lottery code goes in a separate I/ command instead of inside the header.
                   Compila(u, 1, u.RadioButton1, "5", "12", "99MEX012345", "ABCD1234", iva10:="3", rep10:="2")
                   u.Button19.PerformClick()
                   ' For a POS document the closure and number are left empty and the header ends
                   ' with POS.
                   Compila(u, 1, u.RadioButton2, "", "", iva22:="2,20", rep22:="1")
                   u.Button19.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Si conferma il RESO MERCE del documento di vendita numero 12 del " & Oggi & " della Chiusura Fiscale numero 5?",
                                 "ATTENZIONE!! Invio comandi per RESO MERCE eseguito con successo!",
                                 "ATTENZIONE!! Si conferma il RESO MERCE associato al Documento POS del " & Oggi & "?",
                                 "ATTENZIONE!! Invio comandi per RESO MERCE eseguito con successo!"}, Messaggi)
                   Assert.Equal({"-/" & Giorno & "/5/12/99MEX012345///", "I/ABCD1234/0/", "3/N/RESO PER IVA 10%//1.00/3.00/2/10///", "5/1/0////",
                                 "-/" & Giorno & "/////POS/", "3/N/RESO PER IVA 22%//1.00/2.20/1/22///", "5/1/0////"}, Inviati())
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Reso_rifiutato_dalla_stampante_e_documento_aperto_annullato_con_conferma()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' AB: scontrino assente; 08 a documento aperto (FF 04-07): si offre di annullarlo con +/, e il reso seguente riesce.
                   Compila(u, 1, u.RadioButton1, "1", "999", iva22:="1", rep22:="1")
                   ' Document 999 of closure 1 is refused by the printer, which gives the 171
                   ' message.
                   u.Button19.PerformClick()
                   ' Department 61 is accepted by the form but not by the printer; the default Yes
                   ' to the cancel question is what sends +/.
                   Compila(u, 1, u.RadioButton2, "", "", iva22:="1", rep22:="61")
                   u.Button19.PerformClick()
                   ' Only the department changes, and the other fields keep the values of the
                   ' failed attempt, so the third click succeeds.
                   u.TextBox13.Text = "1"
                   u.Button19.PerformClick()
                   ' Odd indexes skip the confirmation question that precedes each outcome.
                   Assert.Equal({"ATTENZIONE!! Invio dati RESO MERCE a stampante non riuscito! Codice: 171 - Scontrino non presente per Reso Merce o Annullo. Si prega di riprovare...",
                                 "ATTENZIONE!! Invio dati RESO MERCE a stampante non riuscito! Codice: 8 - Il reparto non esiste! Il Documento di reso è stato aperto sulla RT. Si vuole annullare il documento di reso in ERRORE?",
                                 "ATTENZIONE!! Invio comandi per RESO MERCE eseguito con successo!"}, Messaggi.Where(Function(s, i) i Mod 2 = 1))
                   Assert.Contains("+/", Inviati())
                   ' Fine carta su una riga: chiuso il messaggio la riga si ripete e il reso riesce.
                   Guasti("3/N/") = "2C/00/00/" : GuastiUnaVolta.Add("3/N/")
                   Messaggi.Clear()
                   Compila(u, 1, u.RadioButton2, "", "", iva22:="1", rep22:="1")
                   u.Button19.PerformClick()
                   ' Skip(1) drops the confirmation question.
                   Assert.Equal({"ATTENZIONE!! Fine Carta. Inserire la carta e premere OK per riprovare!",
                                 "ATTENZIONE!! Invio comandi per RESO MERCE eseguito con successo!"}, Messaggi.Skip(1))
                   ' The item line reaches the printer twice: once refused and once repeated.
                   Assert.Equal(2, Inviati().Count(Function(c) c.StartsWith("3/N/")))
                   Chiudi(u)
               End Sub)
    End Sub

    ' ------------------------------------------------------------------ annullo

    <Fact>
    Public Sub Annullo_di_una_vendita_locale_col_codice_lotteria_e_non_due_volte()
        Pronto()
        Esegui(Sub()
                   Dim v = Vendita("ecr_annullo")
                   Dim u = Apri()
                   Compila(u, 2, u.RadioButton1, v(0), v(1), lotteria:="ABCD1234")
                   u.Button19.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Si conferma l'ANNULLO del documento di vendita numero " & v(1) & " del " & Oggi & " della Chiusura Fiscale numero " & v(0) & "?",
                                 "ATTENZIONE!! Invio comandi per ANNULLO eseguito con successo!"}, Messaggi)
                   ' A local annullo sends a single +/ command with the lottery code after the
                   ' document number, and no item lines.
                   Assert.Equal({"+/1/" & Giorno & "/" & v(0) & "/" & v(1) & "/ABCD1234///"}, Inviati())
                   Assert.False(u.Panel2.Visible)
                   Messaggi.Clear()
                   ' The same closure and number again: the printer refuses an already cancelled
                   ' document with the 170 message, which is checked as the last message.
                   Compila(u, 2, u.RadioButton1, v(0), v(1))
                   u.Button19.PerformClick()
                   Assert.Equal("ATTENZIONE!! Invio dati ANNULLO a stampante non riuscito! Codice: 170 - Scontrino gia in Reso Merce o gia Annullato. Si prega di riprovare...", Messaggi.Last)
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Annullo_di_una_vendita_di_altra_stampante_e_di_un_documento_POS()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   Compila(u, 2, u.RadioButton1, "5", "12", "99MEX012345", iva22:="12,50", rep22:="1")
                   u.Button19.PerformClick()
                   Compila(u, 2, u.RadioButton2, "", "", iva10:="5", rep10:="2")
                   u.Button19.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Si conferma l'ANNULLO del documento di vendita numero 12 del " & Oggi & " della Chiusura Fiscale numero 5?",
                                 "ATTENZIONE!! Invio comandi per ANNULLO eseguito con successo!",
                                 "ATTENZIONE!! Si conferma l'ANNULLO associato al Documento POS del " & Oggi & "?",
                                 "ATTENZIONE!! Invio comandi per ANNULLO eseguito con successo!"}, Messaggi)
                   ' From another printer the serial follows an empty field, where a local annullo
                   ' puts the lottery code; "12,50" becomes 12.50 on the 3/V/ line.
                   Assert.Equal({"+/1/" & Giorno & "/5/12//99MEX012345//", "3/V/ANNULLO IVA 22%//1.00/12.50/1/22///", "5/1/0////",
                                 "+/1/" & Giorno & "/////POS/", "3/V/ANNULLO IVA 10%//1.00/5.00/2/10///", "5/1/0////"}, Inviati())
                   ' Sportello aperto su una riga: chiuso il messaggio la riga si ripete e l'annullo riesce.
                   Guasti("3/V/") = "33/00/00/" : GuastiUnaVolta.Add("3/V/")
                   Messaggi.Clear()
                   Compila(u, 2, u.RadioButton2, "", "", iva10:="5", rep10:="2")
                   u.Button19.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Sportello aperto. Chiudere lo sportello e premere OK per riprovare!",
                                 "ATTENZIONE!! Invio comandi per ANNULLO eseguito con successo!"}, Messaggi.Skip(1))
                   ' The 3/V/ line is sent twice, and only the first one receives the substituted
                   ' reply.
                   Assert.Equal(2, Inviati().Count(Function(c) c.StartsWith("3/V/")))
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Reso_e_annullo_rifiutano_lettere_campi_vuoti_e_numero_mancante()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' Letters are refused as they are typed: TextBox5 and TextBox8 end up empty,
                   ' and each produces its own character message, the first two in the expected
                   ' list.
                   Compila(u, 1, u.RadioButton1, "3a", "", iva22:="2x")
                   Assert.Equal({"", ""}, {u.TextBox5.Text, u.TextBox8.Text})
                   ' Each following click fixes one field and meets the next check, in the order
                   ' of the expected messages. The order is closure, number, 11-character serial,
                   ' 22% price, 22% department, then the NON RISCOSSO SERVIZI amount once
                   ' CheckBox1 is ticked.
                   u.Button19.PerformClick()
                   u.TextBox5.Text = "3"
                   u.Button19.PerformClick()
                   u.TextBox4.Text = "1" : u.TextBox6.Text = "99MEX"
                   u.Button19.PerformClick()
                   u.TextBox6.Text = ""
                   u.Button19.PerformClick()
                   u.TextBox8.Text = "2"
                   u.Button19.PerformClick()
                   u.CheckBox1.Checked = True : u.TextBox13.Text = "1"
                   u.Button19.PerformClick()
                   ' Col firmware vecchio Main non legge i pagamenti ({/n/): nessun NON RISCOSSO SERVIZI noto, come
                   ' all'avvio (una lettura col firmware nuovo, di un test precedente, lo avrebbe lasciato).
                   PagamentoNRservizi = ""
                   u.TextBox2.Text = "0,50"
                   ' The amount is given, but no such payment is known, so the reso is refused
                   ' before anything is sent.
                   u.Button19.PerformClick()
                   ' The two annullo checks: a POS document without a price, then a sale without a
                   ' document number.
                   Compila(u, 2, u.RadioButton2, "", "")
                   u.Button19.PerformClick()
                   Compila(u, 2, u.RadioButton1, "3", "", "99MEX012345", iva22:="2", rep22:="1")
                   u.Button19.PerformClick()
                   Assert.Equal({"ATTENZIONE! I caratteri consentiti sono da 0 a 9!",
                                 "I caratteri consentiti sono da 0 a 9 e la virgola come separatore!",
                                 "ATTENZIONE!! Inserire il Numero di Chiusura Fiscale del Documento di Vendita!",
                                 "ATTENZIONE!! Inserire il Numero del Documento di Vendita!",
                                 "ATTENZIONE!! La Matricola della stampante RT che ha prodotto il Documento di Vendita deve essere di 11 caratteri!",
                                 "ATTENZIONE!! Inserire il Prezzo Totale della Aliquota IVA associata all'articolo reso!",
                                 "ATTENZIONE!! Indicare il Numero di Reparto per il RESO MERCE di Aliquota Iva 22%!",
                                 "ATTENZIONE!! Si è selezionata la presenza di pagamento NON RISCOSSO SERVIZI! Indicare l'importo totale di questo tipo di pagamento.",
                                 "ATTENZIONE!! Impossibile eseguire il Reso Merce per mancanza del Pagamento NON RISCOSSO SERVIZI! Verificare in configurazione pagamenti e riprovare.",
                                 "ATTENZIONE!! Inserire il Prezzo Totale della Aliquota IVA associata all'articolo per l'annullo!",
                                 "ATTENZIONE!! Inserire il Numero del Documento di Vendita!"}, Messaggi)
                   ' None of the eleven refusals sends a command, and the panel stays open.
                   Assert.Empty(Inviati())
                   Assert.True(u.Panel2.Visible)
                   Chiudi(u)
               End Sub)
    End Sub

    ' ------------------------------------------------------------------ lotteria, aiuto, chiusura

    <Fact>
    Public Sub Codice_lotteria_inviato_e_rifiuto_della_stampante()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' The lottery panel opens without a message and limits the code to 8
                   ' characters.
                   u.Button20.PerformClick()
                   Assert.Empty(Messaggi)
                   Assert.True(u.Panel7.Visible AndAlso u.Label29.Visible)
                   Assert.Equal({"Inserisci Codice Lotteria", "Codice Cliente Lotteria", "8"}, {u.Label4.Text, u.Label3.Text, u.TextBox1.MaxLength.ToString})
                   ' Discards anything sent so far, so the next check sees only the lottery
                   ' clicks.
                   Inviati()
                   For Each codice In {"", "ABC"}        ' vuoto o non di 8 caratteri: rifiutato, nulla parte
                       u.TextBox1.Text = codice
                       u.Button16.PerformClick()
                   Next
                   Assert.Equal(Enumerable.Repeat("ATTENZIONE!! Il Codice Lotteria presente sul Documento di Vendita deve essere di 8 caratteri!", 2), Messaggi)
                   Assert.Empty(Inviati())
                   Messaggi.Clear()
                   ' Every I/ command gets the rejection reply, and the panel stays open with the
                   ' code still typed. After Clear, the same click resends the identical command
                   ' and succeeds.
                   Guasti("I/") = "01/00/00/"
                   u.TextBox1.Text = "ABCD1234"
                   u.Button16.PerformClick()
                   Assert.True(u.Panel7.Visible)
                   Guasti.Clear()
                   u.Button16.PerformClick()
                   Assert.Equal({"ATTENZIONE!! Invio Codice Lotteria a stampante non riuscito! Codice: 1 - Campi del comando insufficienti. Si prega di riprovare...",
                                 "ATTENZIONE!! Invio Codice Lotteria eseguito con successo!"}, Messaggi)
                   Assert.Equal({"I/ABCD1234/0/", "I/ABCD1234/0/"}, Inviati())
                   ' Panel7 closes only on success.
                   Assert.False(u.Panel7.Visible)
                   Chiudi(u)
               End Sub)
    End Sub

    <Fact>
    Public Sub Chiusura_riporta_Main_collegato_col_server_di_stampa_attivo()
        Pronto()
        Esegui(Sub()
                   Dim u = Apri()
                   ' Closing from Button10 instead of PictureBox2 must return Main to the same
                   ' connected state.
                   Chiudi(u, u.Button10)
                   Assert.False(RestartComunicazione)
                   ' A sale printed through Main's folder shows that the print server runs again;
                   ' Stampa fails by itself if the Response never arrives or lacks OK.
                   Stampa("ecr_ritorno", "3/S/ACQUA//1/1.50/1////0/", "5/1/0////PC//")
               End Sub)
    End Sub

End Class
