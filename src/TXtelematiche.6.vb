Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Text
Imports System.IO
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Threading

Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each abandon path before the transmission sets TastoSeloTX back to 0 and calls
    ''' SettaColoreTastiTX again, undoing the value 4 set on entry. The validation exits also return
    ''' focus to the grid.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        ' Sounds play only when BloccaAudio is False. Every message box in this routine is wrapped
        ' the same way: Play before the box, Stop after it.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\click.wav")
        ' The value 4 is held while this operation runs. It is reset to 0 only on the exits before
        ' the send, not after a transmission.
        TastoSeloTX = 4
        SettaColoreTastiTX()

        ' An empty closure list means there is nothing to send, so the routine stops before
        ' reading the grid selection.
        If ListBox1.Items.Count = 0 Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessun Azzeramento Fiscale è presente nell'Elenco degli Azzeramenti Fiscali!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        ' The grid row index is used directly as an index into ListBox1, ListBox2 and ListBox3, so
        ' those lists must match the grid rows in order and count.
        Dim Indice As Integer = DataGridView1.CurrentRow.Index
        If Indice < 0 Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare nell'elenco l'Azzeramento Fiscale in stato ESPORTATO da inviare alla agenzia delle entrate!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        ' Only state "2" is accepted. The message calls this ESPORTATO, meaning the closure was
        ' already read from the printer memory.
        Dim StatoAzzeramento As String = ListBox3.Items(Indice).ToString.Trim
        If StatoAzzeramento <> "2" Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! L'Azzeramento selezionato in elenco non è nello stato ESPORTATO! E' consentito l'invio dei soli azzeramenti con stato ESPORTATO.", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        ' Converting through Convert.ToInt32 strips leading zeros and spaces, so "0042" becomes
        ' "42". This normalized number is used in messages, file names, the Progressivo match and
        ' the new-firmware range command. A non-numeric entry throws here.
        Dim NumeroAzzeramento As String = ListBox1.Items(Indice).ToString.Trim
        If NumeroAzzeramento.Length > 0 Then
            Dim Tmp_ As Integer = Convert.ToInt32(NumeroAzzeramento)
            NumeroAzzeramento = Tmp_.ToString.Trim
        End If

        ' The six-character closure code is sent twice, as the from and to bounds of the
        ' old-firmware read command. Any other length aborts the operation.
        Dim Chiusura As String = ListBox2.Items(Indice).ToString.Trim
        If Chiusura.Length <> 6 Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Operazione non possibile! Impossibile acquisire la Data di creazione dell'Azzeramento selezionato.", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        ' Two separate confirmations are required. Both default to No (DefaultButton2), so
        ' pressing Enter cancels.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\RICHIESTA CONFERMA.wav")
        Dim Messaggio As MsgBoxResult = MsgBox("ATTENZIONE!! E' richiesto l'invio del file XML dell'Azzeramento Fiscale " & NumeroAzzeramento & " con stato ESPORTATO all'agenzia delle entrate. Si ricorda che questo azzeramento ha lo stato ESPORTATO perchè già precedentemente letto dalla memoria della stampante RT. Se non si è già provveduto all'invio telematico o il tentativo di invio non ha avuto esito positivo è comunque possibile inviare l'Azzeramento all'agenzia delle entrate. Si conferma l'invio?", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        If Messaggio = MsgBoxResult.No Then
            TastoSeloTX = 0
            SettaColoreTastiTX()
            Exit Sub
        End If

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\RICHIESTA CONFERMA.wav")
        Messaggio = MsgBox("ATTENZIONE!! Per l'invio dell'Azzeramento selezionato è necessaria una seconda conferma. Si confema l'invio?", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        If Messaggio = MsgBoxResult.No Then
            TastoSeloTX = 0
            SettaColoreTastiTX()
            Exit Sub
        End If

        ' Errors while creating folders are swallowed. A missing XML folder shows up later as a
        ' save failure: CodiceSE 1 in the older path, or the write-error message in the newer one.
        If Not (System.IO.Directory.Exists(AppPath() & "\Temp_RicAzz")) Then
            Try
                System.IO.Directory.CreateDirectory(AppPath() & "\Temp_RicAzz")
            Catch ex As Exception
            End Try
        End If

        ' The folder named after Matricola receives the closure XML and the reply files for this
        ' printer.
        If Not (System.IO.Directory.Exists(AppPath() & "\XML\" & Matricola)) Then
            Try
                System.IO.Directory.CreateDirectory(AppPath() & "\XML\" & Matricola)
            Catch ex As Exception
            End Try
        End If

        ' The busy panel and wait cursor are shown before the long blocking exchange.
        ' BufferCompleto and BufferXML are read back after the old-firmware read routine returns,
        ' so they are cleared first to keep an earlier transfer from being reused.
        My.Application.DoEvents()
        Me.Cursor = Cursors.WaitCursor
        Label222.Text = "Lettura del file XML dell'Azzeramento " & NumeroAzzeramento & " dalla stampante. L'operazione potrebbe richiedere alcuni minuti..."
        Panel23.Visible = True
        BufferCompleto = False
        RXbufferUDP = ""
        BufferXML = ""

        ' With ModelloNewFW True this branch is empty and execution continues to the chunked
        ' protocol after End If. Every route through the old-firmware branch ends with Exit Sub.
        If ModelloNewFW = True Then
        Else
            'OLD...........................
            Dim CorrispettivoXML_Chiusura As String = ""
            Dim XMLhead As String = ""
            Dim Chiusura_DataOraRilevazione As String = ""
            Dim pos As Integer = 0
            Dim pos_ As Integer = 0

            Dim Corrispettivo As String = ""
            Dim pos__ As Integer = 0
            Dim CodiceSE As Integer = 0

            Dim Ric As String = ""
            Dim NomeFile As String = ""
            Dim IdOperazione As String = ""
            Dim Esito As String = ""
            Dim Errore As Boolean = False

            Dim ProgressivoRisposta As String = ""
            Dim CorrispettivoResiduo As String = ""
            Dim puoi_uscire As Boolean = True

            My.Application.DoEvents()
            Errore = False

            ' Here CommType 2 selects UDP and every other value selects TCP. The TCP connection
            ' objects are closed on failure only when CommType is 3.
            If CommType = 2 Then
                Errore = InviaLeggiXMLUDP("1/98/4/" & Chiusura & "/" & Chiusura & "/0/")
            Else
                Errore = InviaLeggiXMLTCP("1/98/4/" & Chiusura & "/" & Chiusura & "/0/")
            End If

            ' A True result from the read routine leads to the processing branch. False skips to
            ' the printer-status message after this block.
            If Errore = True Then

                ' BufferCompleto False means the receive side did not get the whole transfer, so
                ' nothing is parsed.
                If BufferCompleto = False Then
                    Me.Cursor = Cursors.Default
                    Label222.Text = ""
                    Panel23.Visible = False
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                    MsgBox("ATTENZIONE!! Ricezione non completa del file XML dell'Azzeramento richiesto alla stampante! Si prega riprovare...", MsgBoxStyle.Exclamation, "Errore")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    If CommType = 3 Then
                        TCPIPattivo = False
                        Try
                            netstream.Close()
                            client1.Close()
                        Catch ex As Exception
                        End Try
                    End If
                    Exit Sub
                End If

                ' The literal "<<ENDE>>" on its own, or an empty buffer, means the printer
                ' returned no closure data.
                If BufferXML = "<<ENDE>>" Or BufferXML.Length = 0 Then
                    Me.Cursor = Cursors.Default
                    Label222.Text = ""
                    Panel23.Visible = False
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Nessun dato ricevuto per l'azzeramento " & NumeroAzzeramento & "!", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Me.Cursor = Cursors.Default
                    puoi_uscire = False
                    If CommType = 3 Then
                        TCPIPattivo = False
                        Try
                            netstream.Close()
                            client1.Close()
                        Catch ex As Exception
                        End Try
                    End If
                    Exit Sub
                End If

                If puoi_uscire = True Then
                    My.Application.DoEvents()
                    Label222.Text = "Preparazione del file XML dell' Azzeramento " & NumeroAzzeramento & "..."
                    ' BufferXML can hold several concatenated XML documents. The loop cuts one
                    ' document at a time, up to its 22-character closing tag
                    ' </p:DatiCorrispettivi>, and keeps the remainder in CorrispettivoResiduo for
                    ' the next pass.
                    CorrispettivoXML_Chiusura = BufferXML

                    Dim Trovato As Boolean = False
                    Do
                        pos = CorrispettivoXML_Chiusura.IndexOf("</p:DatiCorrispettivi>")
                        If pos < 0 Then Exit Do
                        CorrispettivoResiduo = CorrispettivoXML_Chiusura.Substring(pos + 22)
                        CorrispettivoXML_Chiusura = CorrispettivoXML_Chiusura.Substring(0, pos + 22)

                        ' Text before the XML declaration is dropped, so a document that follows
                        ' an earlier one starts at its declaration. A position of 0 needs no cut.
                        pos = CorrispettivoXML_Chiusura.IndexOf("<?xml version=""1.0"" encoding=""utf-8""?>")
                        If pos > 0 Then CorrispettivoXML_Chiusura = CorrispettivoXML_Chiusura.Substring(pos)

                        ' A document with no <Progressivo> tag, or one found at index 0, ends the
                        ' search as not found.
                        pos = CorrispettivoXML_Chiusura.IndexOf("<Progressivo>")
                        If pos <= 0 Then Exit Do

                        ' 13 is the length of "<Progressivo>", and the value runs to the next "<".
                        ' Example: when the target is 42 and the first document holds 41, that
                        ' document is skipped. The loop repeats on the residue, and a second
                        ' document holding 42 sets Trovato.
                        ProgressivoRisposta = CorrispettivoXML_Chiusura.Substring(pos + 13)
                        pos = ProgressivoRisposta.IndexOf("<")
                        ProgressivoRisposta = ProgressivoRisposta.Substring(0, pos).Trim

                        ' Both values are compared as integers, so leading zeros in the printer's
                        ' value do not matter. A non-numeric value throws.
                        If Convert.ToInt32(NumeroAzzeramento) = Convert.ToInt32(ProgressivoRisposta) Then
                            Trovato = True
                            Exit Do
                        End If

                        CorrispettivoXML_Chiusura = CorrispettivoResiduo

                    Loop

                    ' If no document matches, the routine stops with the no-data message and does
                    ' not send anything.
                    If Not Trovato Then
                        Me.Cursor = Cursors.Default
                        Label222.Text = ""
                        Panel23.Visible = False
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Nessun dato ricevuto per l'azzeramento " & NumeroAzzeramento & "!", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Exit Sub
                    End If

                    ' When <DataOraRilevazione> (20 characters) is present, the 10 characters
                    ' after it are appended to the file name. Otherwise the name is just
                    ' Azzeramento_ plus the number.
                    XMLhead = CorrispettivoXML_Chiusura
                    pos_ = XMLhead.IndexOf("<DataOraRilevazione>")
                    If pos_ > -1 Then Chiusura_DataOraRilevazione = XMLhead.Substring(pos_ + 20, 10)
                    NomeFile = "Azzeramento_" & NumeroAzzeramento
                    If Chiusura_DataOraRilevazione.Length > 0 Then NomeFile = NomeFile & "_" & Chiusura_DataOraRilevazione

                    My.Application.DoEvents()

                    Label222.Text = "Salvataggio del file XML in XML\" & Matricola & "\Azzeramento_" & NumeroAzzeramento & ".xml..."

                    ' Any exception from saving through reading the reply is caught at the end and
                    ' sets CodiceSE to 1.
                    Try
                        If System.IO.File.Exists(AppPath() & "\XML\" & Matricola & "\" & NomeFile & ".xml") Then System.IO.File.Delete(AppPath() & "\XML\" & Matricola & "\" & NomeFile & ".xml")

                        ' WriteLine adds a line break after the document text. Any existing file
                        ' with the same name was deleted just before.
                        Using OutFile As New StreamWriter(AppPath() & "\XML\" & Matricola & "\" & NomeFile & ".xml", False)
                            OutFile.WriteLine(CorrispettivoXML_Chiusura)
                            OutFile.Close()
                        End Using

                        ' The saved file is copied to output.xml in the application folder and any
                        ' old input.xml is deleted. The wait loop below ends as soon as input.xml
                        ' exists, so a leftover file would end it at once.
                        If System.IO.File.Exists(AppPath() & "\output.xml") Then System.IO.File.Delete(AppPath() & "\output.xml")
                        System.IO.File.Copy(AppPath() & "\XML\" & Matricola & "\" & NomeFile & ".xml", AppPath() & "\output.xml")

                        My.Application.DoEvents()
                        Label222.Text = "Invio file XML Azzeramento " & NumeroAzzeramento & " all'agenzia delle entrate. Attendere..."
                        If System.IO.File.Exists(AppPath() & "\input.xml") Then System.IO.File.Delete(AppPath() & "\input.xml")
                        ' The current directory is switched so the batch runs in the application
                        ' folder. It is restored after the wait, or in the Catch before
                        ' rethrowing.
                        Dim PrecDir As String = System.IO.Directory.GetCurrentDirectory()
                        System.IO.Directory.SetCurrentDirectory(AppPath())

                        ' The process is not waited on, and disposing it here does not stop the
                        ' batch. An error while starting it is passed to the outer handler.
                        Using proc As New Process()
                            Try
                                ' UseShellExecute False together with CreateNoWindow starts the
                                ' batch without a console window.
                                proc.StartInfo.UseShellExecute = False
                                proc.StartInfo.FileName = AppPath() & "\TXcurl.bat"
                                proc.StartInfo.CreateNoWindow = True
                                proc.Start()
                            Catch ex As Exception
                                System.IO.Directory.SetCurrentDirectory(PrecDir)
                                Throw
                            End Try
                        End Using

                        ' Polls every 6 seconds while DoEvents keeps the form responsive. The only
                        ' exit is input.xml appearing, so the routine waits for as long as that
                        ' takes.
                        Dim Esci As Boolean = True

                        Esci = True
                        Do While Esci = True
                            My.Application.DoEvents()
                            Label222.Text = "Attesa risposta dal cloud dell'agenzia delle entrate. Attendere..."
                            System.Threading.Thread.Sleep(6000)
                            If System.IO.File.Exists(AppPath() & "\input.xml") = True Then Esci = False
                        Loop

                        My.Application.DoEvents()
                        Label222.Text = "Azzeramento " & NumeroAzzeramento & ": verifica della risposta. Attendere..."
                        System.IO.Directory.SetCurrentDirectory(PrecDir)
                        ' A further 3-second pause comes before input.xml is opened.
                        System.Threading.Thread.Sleep(3000)

                        ' ReadToEnd consumes the whole stream on its first pass, so for a
                        ' non-empty file this loop body runs once.
                        Using sr As New StreamReader(AppPath() & "\input.xml")
                            Do While (Not sr.EndOfStream)
                                Ric = sr.ReadToEnd()
                            Loop
                            sr.Close()
                        End Using

                        ' CodiceSE stays 0 (OK) only when the reply contains no "Errori" anywhere
                        ' and does contain <IdOperazione>. An empty reply or any exception gives
                        ' 1; the two error cases give 2.
                        If Ric.Length > 0 Then
                            pos = Ric.IndexOf("Errori")
                            If pos > -1 Then
                                CodiceSE = 2 'Esito in errore
                            Else
                                pos = Ric.IndexOf("<IdOperazione>")
                                If pos = -1 Then
                                    CodiceSE = 2
                                Else
                                    ' 14 is the length of "<IdOperazione>", and the ID runs up to
                                    ' the next closing tag.
                                    IdOperazione = Ric.Substring(pos + 14)
                                    pos = IdOperazione.IndexOf("</")
                                    IdOperazione = IdOperazione.Substring(0, pos)

                                    ' The selected row's columns 2, 3 and 4 receive the status
                                    ' text, today's date as dd/MM/yyyy built from zero-padded
                                    ' parts, and the operation ID.
                                    DataGridView1.Item(2, Indice).Value = "Trasmissione OK"
                                    DataGridView1.Item(3, Indice).Value = DateTime.Now.Day.ToString().Trim().PadLeft(2, "0"c) & "/" & DateTime.Now.Month.ToString().Trim().PadLeft(2, "0"c) & "/" & DateTime.Now.Year.ToString().Trim()
                                    DataGridView1.Item(4, Indice).Value = IdOperazione

                                    My.Application.DoEvents()

                                    ' input.xml is moved to Risposta_N.xml in the printer folder
                                    ' only in this success case. In the other outcomes it stays in
                                    ' the application folder.
                                    If System.IO.File.Exists(AppPath() & "\XML\" & Matricola & "\" & "Risposta_" & NumeroAzzeramento & ".xml") Then System.IO.File.Delete(AppPath() & "\XML\" & Matricola & "\" & "Risposta_" & NumeroAzzeramento & ".xml")
                                    System.IO.File.Move(AppPath() & "\input.xml", AppPath() & "\XML\" & Matricola & "\" & "Risposta_" & NumeroAzzeramento & ".xml")
                                    Me.Focus()
                                End If
                            End If
                        Else
                            CodiceSE = 1
                        End If

                    Catch ex As Exception
                        CodiceSE = 1 'Errore generico
                    End Try

                End If

                ' CodiceSE selects exactly one of the three messages below, and the routine then
                ' exits.
                Me.Cursor = Cursors.Default
                Label222.Text = ""
                Panel23.Visible = False

                If CodiceSE = 0 Then 'Esito OK
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! L'esito contenuto nella risposta della agenzia delle entrate è OK. Il file è stato trasmesso correttamente. Il file XML inviato è stato salvato nella cartella XML\" & Matricola & " con il nome Azzeramento_" & NumeroAzzeramento & ".xml. Il file xml di risposta è stato salvato nella cartella XML\" & Matricola & " con il nome Risposta_" & NumeroAzzeramento & ".xml. Si consiglia di esportare l'elenco degli azzeramenti su file CSV per conservare l'ID assegnato ad ogni file XML dalla agenzia delle entrate. In alternativa ricavare l'ID dai file XML di risposta.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                End If

                If CodiceSE = 1 Then 'Errore Generico
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                    MsgBox("ATTENZIONE!! Errore durante la gestione dell'invio del file XML dell' Azzeramento " & NumeroAzzeramento & "! Verificare il file di Risposta e riprovare...", MsgBoxStyle.Exclamation, "Errore")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                End If

                If CodiceSE = 2 Then 'Errore nell'esito
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                    MsgBox("ATTENZIONE!! Esito ERRORE nella risposta dell'agenzia delle entrate! Verificare nel file Risposta_" & NumeroAzzeramento & ".xml contenuto nella cartella XML\" & Matricola & " l'esito positivo o in errore e la descrizione dell'errore.", MsgBoxStyle.Exclamation, "Errore")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                End If

                Me.Show()
                Me.Focus()
                Exit Sub

            End If

            Me.Cursor = Cursors.Default
            Label222.Text = ""
            Panel23.Visible = False
            Dim MsgErrore As String = "ATTENZIONE!! Richiesta dei file XML non riuscita! Si prega di riprovare..."
            ' RispostaSingleCMD holds the printer's last single-command reply. "1A" and the
            ' cPaperEnd, cSpoOpen and cDispNok constants map to fixed texts. Any other code goes
            ' through DammiPostaction, which fills MsgCodice and MsgDescrizione; a generic text is
            ' used if that call throws.
            If RispostaSingleCMD = "1A" Then
                MsgErrore = "ATTENZIONE!! Richiesta dei file XML non riuscita! Stampante BUSY! Si prega di riprovare..."
            ElseIf RispostaSingleCMD = cPaperEnd Then
                MsgErrore = "ATTENZIONE!! Richiesta dei file XML non riuscita! Stampante in FINE CARTA! Si prega di riprovare..."
            ElseIf RispostaSingleCMD = cSpoOpen Then
                MsgErrore = "ATTENZIONE!! Richiesta dei file XML non riuscita! Stampante in SPORTELLO APERTO! Si prega di riprovare..."
            ElseIf RispostaSingleCMD = cDispNok Then
                MsgErrore = "ATTENZIONE!! Richiesta dei file XML non riuscita! Stampante in DISPLAY DISCONNESSO! Si prega di riprovare..."
            Else
                Try
                    DammiPostaction(RispostaSingleCMD)
                    MsgErrore = "ATTENZIONE!! Richiesta dei file XML non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare..."
                Catch ex As Exception
                    MsgErrore = "ATTENZIONE!! Richiesta dei file XML non riuscita! Si prega di riprovare..."
                End Try
            End If
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
            MsgBox(MsgErrore, MsgBoxStyle.Exclamation, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            Exit Sub

        End If

        ' Only new-firmware printers reach this point, because the older path always exits above.
        Dim EsitoComando As Boolean = False
        ' The normalized number is used as both bounds of the range. Example: for closure 42 the
        ' command is ",/101/0/0/42/42/".
        Dim Comando As String = ",/101/0/0/" & NumeroAzzeramento & "/" & NumeroAzzeramento & "/"
        Dim NumeroRecord As Integer = 0
        Dim CodiceRisposta As String = ""
        Dim DatiRisposta As String = ""
        Dim ValoreRecord As String = ""
        Dim Posizione As Integer

        ' CommType 2, 3 and 4 send. With any other value EsitoComando stays False and the failure
        ' message is shown.
        If CommType = 3 Then
            EsitoComando = InviaSingleTCP(Comando)
        ElseIf CommType = 2 Then
            EsitoComando = InviaSingleUDP(Comando)
        ElseIf CommType = 4 Then
            EsitoComando = InviaSingleTCP_DCR(Comando)
        End If

        ' Only the first two characters of the reply are compared as the result code.
        CodiceRisposta = RispostaSingleCMD
        If CodiceRisposta.Length > 2 Then CodiceRisposta = CodiceRisposta.Substring(0, 2)

        If EsitoComando = False Then
            Me.Cursor = Cursors.Default
            Label222.Text = ""
            Panel23.Visible = False
            Dim MsgErrore As String
            ' According to the messages, code 51 means there is no corrispettivi data for the
            ' closure and 59 means a bad search range.
            If CodiceRisposta = "51" Then
                MsgErrore = "Attenzione!! Nessun dato corrispettivi per la Chiusura " & NumeroAzzeramento & "!"
            ElseIf CodiceRisposta = "59" Then
                MsgErrore = "Attenzione!! Errore di impostazione del range di ricerca!"
            Else
                MsgErrore = "Attenzione!! Richiesta del file XML non riuscita! Si prega di riprovare..."
            End If
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
            MsgBox(MsgErrore, MsgBoxStyle.Exclamation, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        Else
            ' On code 00, the text after the reply's first 9 characters begins with the record
            ' count, up to the first "/". Example: "3/..." gives NumeroRecord 3, and a blank first
            ' field counts as 1. With no "/" the count stays 0 and the no-data message is shown.
            If CodiceRisposta = "00" Then
                DatiRisposta = RispostaSingleCMD.Substring(9)
                Posizione = DatiRisposta.IndexOf("/")
                If Posizione > -1 Then
                    ValoreRecord = DatiRisposta.Substring(0, Posizione).Trim
                    NumeroRecord = 1
                    If ValoreRecord.Length > 0 Then NumeroRecord = Convert.ToInt32(ValoreRecord)
                End If
            End If

            If NumeroRecord = 0 Then
                Me.Cursor = Cursors.Default
                Label222.Text = ""
                Panel23.Visible = False
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                MsgBox("Attenzione!! Nessun dato corrispettivi per la Chiusura " & NumeroAzzeramento & "!", MsgBoxStyle.Exclamation, "Errore")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
            Else
                Comando = "*/"
                Dim Continua As Boolean = True
                Dim Resto As Integer = 0
                Dim PercorsoFile As String = ""
                Dim Intestazione As String = ""
                Dim SecondoCampo As String = ""
                Dim DatiBase64 As String = ""
                Dim NomeFileXML As String = ""
                Dim NomeFileEsito As String = ""

                Do While Continua
                    If CommType = 3 Then
                        EsitoComando = InviaSingleTCP(Comando)
                    ElseIf CommType = 2 Then
                        EsitoComando = InviaSingleUDP(Comando)
                    ElseIf CommType = 4 Then
                        EsitoComando = InviaSingleTCP_DCR(Comando)
                    End If

                    CodiceRisposta = RispostaSingleCMD
                    If CodiceRisposta.Length > 2 Then CodiceRisposta = CodiceRisposta.Substring(0, 2)

                    If EsitoComando = False Then
                        ' Code 52 marks the end of the chunks, so whatever has accumulated is
                        ' decoded.
                        If CodiceRisposta = "52" Then
                            If DatiBase64.Length > 0 Then
                                ' The chunks use the URL-safe Base64 alphabet. '-' and '_' are
                                ' mapped back to '+' and '/', and '=' is added until the length is
                                ' a multiple of 4. Example: 10 characters leave Resto 2, so "=="
                                ' makes 12.
                                DatiBase64 = DatiBase64.Replace("-", "+")
                                DatiBase64 = DatiBase64.Replace("_", "/")
                                Resto = DatiBase64.Length Mod 4
                                If Resto = 1 Then
                                    DatiBase64 &= "==="
                                ElseIf Resto = 2 Then
                                    DatiBase64 &= "=="
                                ElseIf Resto = 3 Then
                                    DatiBase64 &= "="
                                End If
                                ' Convert.FromBase64String throws on text that is still not valid
                                ' Base64. This call lies outside the Try, which guards only the
                                ' file write.
                                Dim BytesXML As Byte() = Convert.FromBase64String(DatiBase64)
                                NomeFileXML = "Azzeramento_" & NumeroAzzeramento
                                ' The date part of the name comes from the last header received.
                                ' The characters at indexes 13-14, 15-16 and 17-18 become
                                ' "20xx-yy-zz", so the header must be at least 19 characters long.
                                ' The reply file gets the same suffix with the Esito_ prefix.
                                NomeFileXML = NomeFileXML & "_20" & Intestazione.Substring(13, 2) & "-" & Intestazione.Substring(15, 2) & "-" & Intestazione.Substring(17, 2) & ".XML"
                                NomeFileEsito = "Esito_Azzeramento_" & NumeroAzzeramento & "_20" & Intestazione.Substring(13, 2) & "-" & Intestazione.Substring(15, 2) & "-" & Intestazione.Substring(17, 2) & ".XML"
                                PercorsoFile = System.IO.Path.Combine(AppPath() & "\XML\" & Matricola, NomeFileXML)
                                Dim ErroreScrittura As Boolean = False
                                Try
                                    System.IO.File.WriteAllBytes(PercorsoFile, BytesXML)
                                Catch ex As Exception
                                    ErroreScrittura = True
                                End Try
                                If ErroreScrittura Then
                                    Me.Cursor = Cursors.Default
                                    Label222.Text = ""
                                    Panel23.Visible = False
                                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                                    MsgBox("Attenzione!! Salvataggio del file XML " & NomeFileXML & " non riuscito! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Errore")
                                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                                    Exit Sub
                                End If
                            Else
                                Me.Cursor = Cursors.Default
                                Label222.Text = ""
                                Panel23.Visible = False
                                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                                MsgBox("Attenzione!! Nessun dato corrispettivi per la Chiusura " & NumeroAzzeramento & "!", MsgBoxStyle.Exclamation, "Errore")
                                If Not BloccaAudio Then My.Computer.Audio.Stop()
                                Exit Sub
                            End If
                            ' Clearing Continua after a successful save is the normal end of the
                            ' loop.
                            Continua = False
                        Else
                            Me.Cursor = Cursors.Default
                            Label222.Text = ""
                            Panel23.Visible = False
                            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                            MsgBox("Attenzione!! Richiesta del file XML non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Errore")
                            If Not BloccaAudio Then My.Computer.Audio.Stop()
                            Exit Sub
                        End If
                    Else
                        If CodiceRisposta = "00" Then
                            ' After the first 9 characters the reply holds a header (kept for the
                            ' file name), a second field and the Base64 chunk, which is appended
                            ' to DatiBase64. If no closing "/" follows, the rest of the reply is
                            ' taken as the chunk.
                            DatiRisposta = RispostaSingleCMD.Substring(9)
                            Posizione = DatiRisposta.IndexOf("/")
                            If Posizione > -1 Then
                                Intestazione = DatiRisposta.Substring(0, Posizione).Trim
                                DatiRisposta = DatiRisposta.Substring(Posizione + 1)
                                Posizione = DatiRisposta.IndexOf("/")
                                SecondoCampo = DatiRisposta.Substring(0, Posizione).Trim
                                DatiRisposta = DatiRisposta.Substring(Posizione + 1)
                                Posizione = DatiRisposta.IndexOf("/")
                                If Posizione > -1 Then
                                    DatiBase64 &= DatiRisposta.Substring(0, Posizione).Trim
                                Else
                                    DatiBase64 &= DatiRisposta
                                End If
                            End If
                        End If
                    End If
                Loop

                ' PercorsoFile is set only in the code-52 branch, which is the only way the loop
                ' finishes without Exit Sub.
                If System.IO.File.Exists(AppPath() & "\output.xml") Then System.IO.File.Delete(AppPath() & "\output.xml")
                System.IO.File.Copy(PercorsoFile, AppPath() & "\output.xml")

                My.Application.DoEvents()
                Label222.Text = "Invio file XML dei Corrispettivi dell'Azzeramento " & NumeroAzzeramento & " all'A.d.E. Attendere..."
                If System.IO.File.Exists(AppPath() & "\input.xml") Then System.IO.File.Delete(AppPath() & "\input.xml")
                Dim DirPrecedente As String = System.IO.Directory.GetCurrentDirectory()
                System.IO.Directory.SetCurrentDirectory(AppPath())

                ' Here a failure to start the batch is handled locally: the directory is restored,
                ' the busy panel is cleared and a message is shown.
                Using proc As New Process()
                    Try
                        proc.StartInfo.UseShellExecute = False
                        proc.StartInfo.FileName = AppPath() & "\TXcurl.bat"
                        proc.StartInfo.CreateNoWindow = True
                        proc.Start()
                    Catch ex As Exception
                        System.IO.Directory.SetCurrentDirectory(DirPrecedente)
                        Me.Cursor = Cursors.Default
                        Label222.Text = ""
                        Panel23.Visible = False
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                        MsgBox("Attenzione!! Invio del file XML non riuscito! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Errore")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Exit Sub
                    End Try
                End Using

                ' The same 6-second polling as the older path, with the appearance of input.xml as
                ' the only exit.
                Dim AttesaRisposta As Boolean = True
                Do While AttesaRisposta = True
                    My.Application.DoEvents()
                    Label222.Text = "Attesa risposta dal cloud dell'agenzia delle entrate. Attendere..."
                    System.Threading.Thread.Sleep(6000)
                    If System.IO.File.Exists(AppPath() & "\input.xml") = True Then AttesaRisposta = False
                Loop

                My.Application.DoEvents()
                Label222.Text = "XML Corrispettivi, verifica della risposta. Attendere..."
                System.IO.Directory.SetCurrentDirectory(DirPrecedente)
                System.Threading.Thread.Sleep(3000)

                Dim RispostaXML As String = ""
                Dim ErroreEsito As Boolean = False

                ' As above, ReadToEnd returns the whole file on the first pass.
                Using sr As New StreamReader(AppPath() & "\input.xml")
                    Do While (Not sr.EndOfStream)
                        RispostaXML = sr.ReadToEnd()
                    Loop
                    sr.Close()
                End Using

                Dim CodiceErrore As Integer = 0
                Dim CodiceErroreTxt As String = ""
                Dim DescrizioneErrore As String = ""
                Dim MessaggioEsito As String = ""

                ' A non-empty reply is moved to the Esito_ file in the printer folder before it is
                ' parsed. An empty reply is left in place as input.xml.
                If RispostaXML.Length > 0 Then
                    If System.IO.File.Exists(System.IO.Path.Combine(AppPath() & "\XML\" & Matricola, NomeFileEsito)) Then System.IO.File.Delete(System.IO.Path.Combine(AppPath() & "\XML\" & Matricola, NomeFileEsito))
                    System.IO.File.Move(AppPath() & "\input.xml", System.IO.Path.Combine(AppPath() & "\XML\" & Matricola, NomeFileEsito))

                    Dim IdRicevuto As String = ""
                    ' The ID is extracted whenever it is present, so it also appears in rejection
                    ' messages.
                    Posizione = RispostaXML.IndexOf("<IdOperazione>")
                    If Posizione > -1 Then
                        IdRicevuto = RispostaXML.Substring(Posizione + 14)
                        Posizione = IdRicevuto.IndexOf("</")
                        IdRicevuto = IdRicevuto.Substring(0, Posizione).Trim
                    End If

                    ' Only the first <Errore> block is parsed. The text after <Codice> (8
                    ' characters) becomes CodiceErrore, and the text after <Descrizione> (13
                    ' characters) becomes the description. If <Codice> is missing the code stays
                    ' 0; a non-numeric code throws.
                    Posizione = RispostaXML.IndexOf("<Errori>")
                    If Posizione > -1 Then
                        ErroreEsito = True
                        CodiceErrore = 0
                        CodiceErroreTxt = ""
                        DescrizioneErrore = ""
                        Posizione = RispostaXML.IndexOf("<Errore>")
                        If Posizione > -1 Then
                            Dim BloccoErrore As String = RispostaXML.Substring(Posizione + 8)
                            Posizione = BloccoErrore.IndexOf("<Codice>")
                            If Posizione > -1 Then
                                CodiceErroreTxt = BloccoErrore.Substring(Posizione + 8)
                                Posizione = CodiceErroreTxt.IndexOf("</")
                                CodiceErroreTxt = CodiceErroreTxt.Substring(0, Posizione).Trim
                                CodiceErrore = Convert.ToInt32(CodiceErroreTxt)
                            End If
                            Posizione = BloccoErrore.IndexOf("<Descrizione>")
                            If Posizione > -1 Then
                                DescrizioneErrore = BloccoErrore.Substring(Posizione + 13)
                                Posizione = DescrizioneErrore.IndexOf("</")
                                DescrizioneErrore = DescrizioneErrore.Substring(0, Posizione).Trim
                            End If
                        End If

                        ' Codes 0, 200-209, 300-306 and 99999 are reported as blocking, with
                        ' advice not to resend. Codes 307, 308 and 215 are reported as received
                        ' despite the error. Any other code is reported as temporary, to retry
                        ' later. Example: 305 is blocking, 310 is temporary and 215 counts as
                        ' received.
                        MessaggioEsito = "Il file XML dei Corrispettivi dell'Azzeramento " & NumeroAzzeramento & " è stato salvato con il nome " & NomeFileXML & " ed inviato ma è stato rifiutato dall'A.d.E. con ID: " & IdRicevuto & "! ERRORE: " & CodiceErroreTxt & " - " & DescrizioneErrore & ". "
                        If CodiceErrore = 0 Then
                            MessaggioEsito = MessaggioEsito & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & NomeFileEsito & "."
                        ElseIf CodiceErrore > 199 And CodiceErrore < 210 Then
                            MessaggioEsito = MessaggioEsito & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & NomeFileEsito & "."
                        ElseIf CodiceErrore > 299 And CodiceErrore < 307 Then
                            MessaggioEsito = MessaggioEsito & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & NomeFileEsito & "."
                        ElseIf CodiceErrore = 99999 Then
                            MessaggioEsito = MessaggioEsito & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & NomeFileEsito & "."
                        ElseIf CodiceErrore = 307 Or CodiceErrore = 308 Or CodiceErrore = 215 Then
                            MessaggioEsito = "Il file XML dei Corrispettivi dell' Azzeramento " & NumeroAzzeramento & " è stato salvato con il nome " & NomeFileXML & " ed inviato con successo e ricevuto dall'A.d.E. con ID " & IdRicevuto & " nonostante che nella risposta sia indicato ERRORE: " & CodiceErroreTxt & " - " & DescrizioneErrore & ". E' stato salvato il file XML di risposta " & NomeFileEsito & "."
                        Else
                            MessaggioEsito = MessaggioEsito & "Si tratta di un errore temporaneo non condizionato dal contenuto del file XML. Si consiglia pertanto di attendere e poi riprovare. Nel frattempo è stato salvato il file XML di risposta " & NomeFileEsito & " consultabile per verificare l'errore restituito."
                        End If

                        Me.Cursor = Cursors.Default
                        Label222.Text = ""
                        Panel23.Visible = False
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                        MsgBox(MessaggioEsito, MsgBoxStyle.Exclamation, "Errore")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Else
                        Me.Cursor = Cursors.Default
                        Label222.Text = ""
                        Panel23.Visible = False
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                        MsgBox("Attenzione!! Il file XML dei Corrispettivi dell' Azzeramento " & NumeroAzzeramento & " è stato salvato con il nome " & NomeFileXML & " ed inviato con successo e ricevuto dall'A.d.E. con ID " & IdRicevuto & ". E' stato salvato il file XML di risposta " & NomeFileEsito & ".", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                    End If
                Else
                    Me.Cursor = Cursors.Default
                    Label222.Text = ""
                    Panel23.Visible = False
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                    MsgBox("Attenzione!! Risposta dell'A.d.E. vuota per l'Azzeramento " & NumeroAzzeramento & "! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Errore")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                End If
            End If
        End If

    End Sub

End Class
