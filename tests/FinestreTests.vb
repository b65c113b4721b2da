' Le sei finestre, aperte come le apre il programma e richiuse verso chi le ha aperte:
' Documentazione, Estensioni, ConfiguraMail, AggiornamentoFW, Configurazione e ConfigurazioneN.
Imports System.Reflection
Imports telreRio

Public Class FinestreTests

    ''' <summary>Main del thread delle finestre (le istanze predefinite sono per thread): solo dentro Esegui.</summary>
    Private Shared ReadOnly Property M As Main
        Get
            Return Global.telreRio.My.MyProject.Forms.Main
        End Get
    End Property

    ''' <summary>Main aperto e collegato alla stampante sostitutiva col firmware nuovo.</summary>
    Private Shared Sub Pronto()
        Esegui(Sub()
                   Dim primo = Not Application.OpenForms.OfType(Of Main).Any(), vecchio = Not primo AndAlso Not ModelloNewFW
                   If primo Then ScriviIni(3)
                   Firmware("new")
                   If primo Then M.Show()
                   ' Lasciato sul vecchio da un test fallito: Main si accorge del cambio dopo i suoi tempi di attesa.
                   If vecchio Then Attendi(Function() Not StampanteConnessa, 120)
                   Assert.True(Attendi(Function() StampanteConnessa AndAlso M.Visible AndAlso M.Label2.Text.Trim <> "", 120), "Main non collegato")
               End Sub)
    End Sub

    ''' <summary>
    ''' Cambia il firmware della sostitutiva mentre una finestra figlia tiene il collegamento al posto di
    ''' Main, che alla sua chiusura si ricollega. Il programma legge il firmware solo all'avvio: se ne
    ''' impostano le variabili come le imposta l'avvio.
    ''' </summary>
    Private Shared Sub Firmware(fw As String)
        AvviaStampante(fw)
        ModelloNewFW = (fw = "new")
        VersioneFW = If(ModelloNewFW, FwNuovo, FwVecchio)
    End Sub

    ''' <summary>Le versioni che la sostitutiva riporta a v/.</summary>
    Private Const FwNuovo = "OV01.11G", FwVecchio = "F069.30"

    Private Shared Function Aperta(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.GetType Is GetType(T) AndAlso f.Visible)
    End Function

    ''' <summary>I tasti di Main non fanno nulla mentre il server di stampa scorre la cartella: si ripremono.</summary>
    Private Shared Sub Premi(b As Button, fatto As Func(Of Boolean))
        For i = 1 To 10
            b.PerformClick()
            If Attendi(fatto, 1) Then Return
        Next
        Assert.True(fatto(), b.Name & " non apre la finestra")
    End Sub

    ''' <summary>Apre una finestra da un tasto di Main e attende che abbia finito di leggere la stampante.</summary>
    Private Shared Function Apri(Of T As Form)(tasto As Func(Of Button), pronta As Func(Of T, Boolean)) As T
        Dim f As T = Nothing
        Esegui(Sub()
                   Premi(tasto(), Function() Aperta(Of T)() IsNot Nothing)
                   f = Aperta(Of T)()
                   Assert.False(M.Visible)
                   Assert.True(Attendi(Function() pronta(f), 60), GetType(T).Name & " non pronta")
               End Sub)
        Return f
    End Function

    Private Shared Function ApriTecnico() As Tecnico
        Dim t As Tecnico = Nothing
        Esegui(Sub()
                   Premi(M.Button212, Function() M.Panel222.Visible OrElse Aperta(Of Tecnico)() IsNot Nothing)
                   If M.Panel222.Visible Then M.TextBox801.Text = "" : M.Button802.PerformClick()
                   t = Aperta(Of Tecnico)()
                   Assert.True(Attendi(Function() t.Button416.Enabled, 20))
               End Sub)
        Return t
    End Function

    ''' <summary>Chiude una finestra aperta da Main col suo tasto: Main torna visibile e collegato.</summary>
    Private Shared Sub Torna(f As Form, chiudi As Control)
        Esegui(Sub()
                   Clic(chiudi)
                   Assert.False(f.Visible)
                   Assert.True(M.Visible)
                   Assert.True(Attendi(Function() StampanteConnessa, 20))
               End Sub)
    End Sub

    ''' <summary>PictureBox4 di una finestra: la sua pagina di DOC, e alla chiusura di nuovo la finestra.</summary>
    Private Shared Sub Pagina(chi As Form, pb As PictureBox, nome As String)
        Esegui(Sub()
                   Clic(pb)
                   Dim d = Aperta(Of Documentazione)()
                   Assert.False(chi.Visible)
                   Assert.Equal(File.ReadAllText(Path.Combine(Cartella, "DOC", nome & ".txt")), d.TextBox1.Text)
                   d.Button1.PerformClick()
                   Assert.False(d.Visible)
                   Assert.True(chi.Visible, nome & " non torna visibile")
               End Sub)
    End Sub

    <Fact>
    Public Sub Documentazione_mostra_la_pagina_di_ogni_finestra_e_torna_a_essa()
        Pronto()
        Try
            Esegui(Sub() Pagina(M, M.PictureBox4, "Main"))
            Dim t = ApriTecnico()
            Pagina(t, t.PictureBox4, "Tecnico")
            Torna(t, t.PictureBox2)
            Dim d = Apri(Of DFGE)(Function() M.Button209, Function(f) Not f.Timer1.Enabled)
            Pagina(d, d.PictureBox4, "DFGE")
            Torna(d, d.PictureBox2)
            Dim x = Apri(Of TXtelematiche)(Function() M.Button210, Function(f) Not f.Timer1.Enabled)
            Pagina(x, x.PictureBox4, "TXtelematiche")
            Torna(x, x.PictureBox2)
            Dim l = Apri(Of TXlotteria_G100)(Function() M.Button211, Function(f) Not f.Timer1.Enabled)
            Pagina(l, l.PictureBox4, "TXlotteria_G100")
            ' Uso come ECR si apre solo col firmware vecchio (col nuovo Button208 apre la pagina web).
            Esegui(Sub() Firmware("old"))
            Torna(l, l.PictureBox2)
            Dim u = Apri(Of UsoComeECR)(Function() M.Button208, Function(f) True)
            Pagina(u, u.PictureBox4, "UsoComeECR")
            Esegui(Sub() Firmware("new"))
            Torna(u, u.PictureBox2)
        Finally
            Pronto()
        End Try
    End Sub

    ''' <summary>
    ''' Per i tasti che attendono in un ciclo DoEvents la chiusura della finestra che aprono: premuti fuori
    ''' da Esegui e la finestra cercata con brevi Esegui, così i MsgBox che la precedono possono chiudersi.
    ''' </summary>
    Private Shared Function Lancia(Of T As Form)(chi As Func(Of Form), tasto As Func(Of Button)) As T
        Esegui(Sub() chi().BeginInvoke(New Action(Sub() tasto().PerformClick())))
        Dim f As T = Nothing
        Assert.True(Attesa(Function()
                               f = Aperta(Of T)()
                               Return f IsNot Nothing AndAlso Not chi().Visible
                           End Function), GetType(T).Name & " non si apre")
        Return f
    End Function

    Private Shared Function Attesa(cond As Func(Of Boolean), Optional secondi As Integer = 30) As Boolean
        Dim fine = DateTime.Now.AddSeconds(secondi), ok = False
        Do
            Esegui(Sub() ok = cond())
            If ok Then Return True
            Threading.Thread.Sleep(200)
        Loop While DateTime.Now < fine
        Return False
    End Function

    ''' <summary>Button113 sta in Panel213, aperto da Button204.</summary>
    Private Shared Function ApriEstensioni() As Estensioni
        Esegui(Sub() M.Button204.PerformClick())
        Return Lancia(Of Estensioni)(Function() M, Function() M.Button113)
    End Function

    <Fact>
    Public Sub Estensioni_aggiunge_e_toglie_un_estensione_che_il_server_di_stampa_salta()
        Pronto()
        Dim ini = Path.Combine(Cartella, "FileExt.ini")
        Dim prova = Path.Combine(Cartella, "Cartella_Stampa", "prova_estensioni.txt")
        File.Delete(ini)
        Dim w = ApriEstensioni()
        Esegui(Sub()
                   Messaggi.Clear()
                   w.TextBox1.Text = "log" : w.Button1.PerformClick()
                   Assert.Contains(Messaggi, Function(s) s.Contains("Le estensioni LOG o XML non possono essere usate"))
                   w.TextBox1.Text = "txt" : w.Button1.PerformClick()
                   Assert.Equal({"txt"}, w.ListBox1.Items.Cast(Of String))
                   Assert.Equal("[txt]" & vbCrLf, File.ReadAllText(ini))
                   w.Button3.PerformClick()
               End Sub)
        Assert.True(Attesa(Function() M.Visible AndAlso M.ListBox5.Items.Contains("txt"), 10), "Main non rilegge le estensioni")
        ' bravoRix.ini cerca *.txt: con txt escluso il file resta nella cartella, tolto txt viene stampato.
        File.WriteAllText(prova, "7/0/1/PROVA ESTENSIONI/" & vbCrLf)
        Assert.False(Attesa(Function() Not File.Exists(prova), 4), "file con estensione esclusa preso dal server")
        w = ApriEstensioni()
        Esegui(Sub()
                   Assert.Equal({"txt"}, w.ListBox1.Items.Cast(Of String))
                   w.ListBox1.SelectedIndex = 0 : w.Button2.PerformClick()
                   Assert.Empty(w.ListBox1.Items)
                   w.Button3.PerformClick()
               End Sub)
        Assert.True(Attesa(Function() Not File.Exists(prova), 20), "file non preso dopo aver tolto l'estensione")
    End Sub

    <Fact>
    Public Sub ConfiguraMail_salva_i_parametri_nel_formato_di_LoadMail()
        Pronto()
        Esegui(Sub()
                   M.Button215.PerformClick()
                   Assert.True(M.Button8.Visible)
                   M.Button8.PerformClick()
                   Dim w = Aperta(Of ConfiguraMail)()
                   Assert.False(M.Visible)
                   w.TextBox1.Text = "cassa@esempio.it" : w.TextBox2.Text = "cassa" : w.TextBox3.Text = "segreta"
                   w.TextBox4.Text = "127.0.0.1" : w.NumericUpDown1.Value = 2525
                   Messaggi.Clear()
                   w.Button1.PerformClick()
                   Assert.Contains("Parametri Mail salvati correttamente!", Messaggi)
                   w.Button2.PerformClick()
                   Assert.True(M.Visible)
                   GetType(Main).GetMethod("LoadMail", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(M, Nothing)
                   Assert.Equal({"cassa@esempio.it", "cassa", "segreta", "127.0.0.1", "2525"}, {Mail_Mittente, Mail_Username, Mail_Password, Mail_SMTP, Mail_Porta.ToString})
                   ' Riaperta, la finestra mostra i valori salvati.
                   M.Button8.PerformClick()
                   w = Aperta(Of ConfiguraMail)()
                   Assert.Equal({"cassa@esempio.it", "cassa", "segreta", "127.0.0.1", "2525"}, {w.TextBox1.Text, w.TextBox2.Text, w.TextBox3.Text, w.TextBox4.Text, w.NumericUpDown1.Value.ToString})
                   w.Button2.PerformClick()
                   Assert.True(M.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub AggiornamentoFW_rilegge_la_versione_cambiata_e_la_rende_a_Tecnico()
        Pronto()
        Dim t = ApriTecnico()
        Try
            ' Aggiornamento dal firmware vecchio della sostitutiva (F069.30, che Tecnico ammette) al nuovo:
            ' il programma ha letto all'avvio il vecchio, la stampante ha ora il nuovo.
            ModelloNewFW = False : VersioneFW = FwVecchio
            Dim w = Lancia(Of AggiornamentoFW)(Function() t, Function() t.Button411)
            Esegui(Sub()
                       Assert.Equal({"Matricola: " & Matricola, "Versione FW: " & FwVecchio}, {w.Label2.Text, w.Label3.Text})
                       w.Button2.PerformClick()
                       Assert.Equal("Versione FW: " & FwNuovo, w.Label3.Text)
                       w.Button3.PerformClick()
                   End Sub)
            Assert.True(ModiAggiornamentoFW)
            Assert.Equal(FwNuovo, VersioneFW)
            Assert.True(Attesa(Function() t.Visible AndAlso t.Label223.Text = "Versione FW: " & FwNuovo, 10), "Tecnico non mostra la nuova versione")
        Finally
            ModelloNewFW = True
        End Try
        Torna(t, t.PictureBox2)
    End Sub

    <Fact>
    Public Sub Configurazione_scrive_e_rilegge_reparto_e_pagamento_su_firmware_nuovo_e_vecchio()
        Pronto()
        Try
            For Each fw In {"new", "old"}
                Esegui(Sub()
                           Premi(M.Button207, Function() Not M.Visible)
                           Dim c As Configurazione = If(fw = "new", Aperta(Of ConfigurazioneN)(), Aperta(Of Configurazione)())
                           Assert.True(Attendi(Function() Not c.Timer1.Enabled, 30))
                           Assert.Equal(If(fw = "new", 12, 5), c.ListBox1.Items.Count)
                           c.ListBox2.SelectedIndex = 2
                           c.TextBox1.Text = "FRUTTA " & fw : c.TextBox2.Text = "2" : c.TextBox3.Text = "1.50"
                           c.Button1.PerformClick()
                           Assert.Equal("3 - FRUTTA " & fw & " - IVA 2 - 1.50", c.ListBox2.Items(2))
                           c.ListBox3.SelectedIndex = 5
                           c.TextBox4.Text = "BONIFICO " & fw
                           c.Button2.PerformClick()
                           Assert.Equal("6 - BONIFICO " & fw, c.ListBox3.Items(5))
                           If fw = "old" Then
                               ' L'aliquota 6 c'è solo sul firmware nuovo: la stampante risponde 09.
                               Messaggi.Clear()
                               c.TextBox2.Text = "6" : c.Button1.PerformClick()
                               Assert.Contains(Messaggi, Function(s) s.Contains("non riuscito! Codice: 9 - Aliquota IVA errata"))
                               Assert.Equal("3 - FRUTTA old - IVA 2 - 1.50", c.ListBox2.Items(2))
                           End If
                           ' Il giro seguente sull'altro firmware.
                           Firmware(If(fw = "new", "old", "new"))
                           c.Button3.PerformClick()
                           Assert.False(c.Visible)
                           ' Con RestartComunicazione Main, mostrato, riapre il collegamento e riavvia il controllo.
                           Assert.True(M.Visible AndAlso M.Timer_Check.Enabled)
                       End Sub)
            Next
        Finally
            Pronto()
        End Try
    End Sub

End Class
