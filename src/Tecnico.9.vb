' Handlers for the technician area of the Tecnico form that talk to the printer: setting a new
' invoice number, sending one typed command, sending every line of a text file as a command, and
' loading the TecnicoAttiva flags into a grid of check boxes. Each send path builds a command
' string, picks a sender by CommType, then reads the first two characters of RitornaCom as the
' reply code. A code of "00" is handled as success, and other codes go to DammiPostaction, which
' fills MsgCodice, MsgDescrizione or PostActionError for the message shown. During a send, LockKey
' is True and Timer2 is stopped, so handlers that open with a LockKey check return at once. The
' send paths end by clearing LockKey and restarting Timer2 at a 200 ms interval.
Imports telreRio.Module1
Imports System.IO

Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Panel304 is the free-command panel opened by Button410, and Panel305 is the check-box panel
    ''' opened by Button412.
    ''' </summary>
    Friend WithEvents Panel304 As System.Windows.Forms.Panel
    Friend WithEvents Panel305 As System.Windows.Forms.Panel
    ''' <summary>
    ''' TextBox122 takes the single command that Button87 sends, and ListBox6 logs that command and
    ''' the printer reply.
    ''' </summary>
    Friend WithEvents TextBox122 As System.Windows.Forms.TextBox
    Friend WithEvents ListBox6 As System.Windows.Forms.ListBox
    ''' <summary>
    ''' TextBox123 holds the command file path filled in by Button86, and ListBox11 buffers the
    ''' non-empty lines of that file before Button88 sends them.
    ''' </summary>
    Friend WithEvents TextBox123 As System.Windows.Forms.TextBox
    Friend WithEvents ListBox11 As System.Windows.Forms.ListBox
    ''' <summary>
    ''' CheckBox1 mirrors the first character of TecnicoAttiva, as do CheckBox2 to CheckBox12 for
    ''' the following characters.
    ''' </summary>
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox


    Private Sub Button134_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button134.Click
        'btnImpostaFattura
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ' A send from another handler is still running, so the click only gives its sound and is
        ' ignored.
        If LockKey = True Then Exit Sub
        If TextBox162.Text.Trim.Length = 0 Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Inserire il Numero di Fattura!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            TextBox162.Focus()
            Exit Sub
        End If
        Dim cliente As String = TextBox162.Text.Trim
        ' Convert.ToInt64 throws on text that is not a whole number, so only numeric input goes
        ' past this point; the String result is converted back to a number in the comparison
        ' below.
        Dim cnumero As String = Convert.ToInt64(cliente)
        'Verifica la differenza : se il nuovo numero è inferiore al NumeroFatturaUltimo
        ' dà un messaggio più specifico
        Dim procedi As Boolean = False
        ' A number lower than the last one recorded switches to the longer warning about a daily
        ' closure, for example 40 against a stored 42; an equal or higher number gets the short
        ' confirmation.
        If (NumeroFatturaUltimo > cnumero) Then
            procedi = True
        End If
        Dim risposta As MsgBoxResult
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        End If
        If Not procedi Then
            risposta = MsgBox("ATTENZIONE!! Si conferma l'impostazione del nuovo Numero di Fattura?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Richiesta di Conferma")
        Else
            risposta = MsgBox("ATTENZIONE!! Si ricorda che nel caso di presenza di Fatture nella giornata aperta con numero Fattura superiore a quello da impostare va prima necessariamente effettuata una CHIUSURA GIORNALIERA altrimenti la nuova impostazione sarà rifiutata dalla stampante fiscale! Si vuole proseguire nell'impostazione del nuovo numero di Fattura?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Richiesta di Conferma")
        End If
        If BloccaAudio = False Then
            My.Computer.Audio.Stop()
        End If
        ' Both prompts default to No (DefaultButton2), so pressing Enter cancels before anything
        ' is locked or sent.
        If risposta = MsgBoxResult.No Then Exit Sub
        ' From here the keys are disabled, LockKey is set and Timer2 is stopped until the end of
        ' the method, which blocks other LockKey-checking handlers during the send.
        DisabilitaTastiDisplay()
        LockKey = True
        Timer2.Enabled = False

        Me.Cursor = Cursors.WaitCursor
        Label242.Text = "Impostazione nuovo numero di fattura..."
        Panel28.Visible = True
        Dim EsitoInvio As Boolean = False
        Dim Codice As String
        ' Cassiere and Reparto are padded on the right with spaces and the invoice number on the
        ' left with zeros, but longer input is not cut. For example cashier "7", number "42" and
        ' department "1" give "I/7  000042/1/1    /".
        Dim Cassiere As String = TextBox161.Text.Trim.PadRight(3, " ")
        Dim NumeroFattura As String = TextBox162.Text.Trim.PadLeft(6, "0")
        Dim Reparto As String = TextBox163.Text.Trim.PadRight(5, " ")
        'costruisce il comando
        Dim Comando As String = "I/" & Cassiere & NumeroFattura & "/1/" & Reparto & "/"
        ' CommType selects the sender; a value outside 1 to 4 sends nothing and leaves EsitoInvio
        ' False, which is reported as a failed write.
        If CommType = 1 Then
            EsitoInvio = InviaUnoRS232(Comando)
        ElseIf CommType = 2 Then
            EsitoInvio = InviaUnoUDP(Comando)
        ElseIf CommType = 3 Then
            EsitoInvio = InviaUnoTCP(Comando)
        ElseIf CommType = 4 Then
            EsitoInvio = InviaUnoTCP_DCR(Comando)
        End If
        If Not EsitoInvio Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Scrittura nuovo numero Fattura non riuscita!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
        Else
            ' A successful send leaves the printer reply in RitornaCom, and its first two
            ' characters are the status code checked below.
            Codice = RitornaCom.Substring(0, 2)
            If Codice = "00" Then
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Impostazione nuovo Numero di Fattura eseguita con successo!", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                ' The stored last number changes only on a "00" reply, so the lower-number warning
                ' above uses the value the printer accepted.
                NumeroFatturaUltimo = Convert.ToInt64(NumeroFattura)
            ElseIf Codice = "6D" Then
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Numero di Fattura non corretto! Se si è impostato un numero Fattura minore dell'ultimo utilizzato nella giornata aperta è necessario prima effettuare una CHIUSURA GIORNALIERA. Verificare e riprovare...", MsgBoxStyle.Critical, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
            Else
                'codice<>"00"
                DammiPostaction(Codice)
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Lettura numero ultima Fattura da stampante non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione, MsgBoxStyle.Critical, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
            End If
        End If 'EsitoInvio
        ' Every outcome of the send reaches this point, so panels, key colours, LockKey, display
        ' keys and Timer2 are restored here whether the write succeeded or failed.
        ChiudiPannelliTec()
        TastoSeloTec = 0
        SettaColoreTastiTec()
        LockKey = False
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True


    End Sub

    Private Sub Button410_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button410.Click
        'btnInviaComando'
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ChiudiPannelliTec()
        ' TastoSeloTec is set before SettaColoreTastiTec is called; 10 here, 12 in Button412 and 0
        ' when closing.
        TastoSeloTec = 10
        SettaColoreTastiTec()
        ' linit is True only while the three input boxes are cleared.
        linit = True
        TextBox122.Text = ""
        ListBox6.Items.Clear()
        TextBox123.Text = ""
        linit = False
        TextBox122.Focus()
        Panel304.Enabled = True
        Panel304.Visible = True

    End Sub

    ''' <summary>
    ''' Closes the panels and restores LockKey, the display keys and Timer2 without testing LockKey
    ''' first, so it also ends a locked state.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        'btnChiudiMessaggioSF20
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ChiudiPannelliTec()
        TastoSeloTec = 0
        SettaColoreTastiTec()
        LockKey = False
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub

    Private Sub Button87_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button87.Click
        ' btnInviaComandoSF20
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        If LockKey = True Then Exit Sub
        ' The empty check also guards the Substring below, which needs at least one character.
        If TextBox122.Text.Trim.Length = 0 Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Inserire il Comando SF20!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            TextBox122.Focus()
            Exit Sub
        End If
        LockKey = True
        Timer2.Enabled = False
        Dim comando As String = TextBox122.Text.Trim

        ' A trailing "/" is added when missing, so "R" is sent as "R/" and "R/" is sent unchanged.
        If comando.Substring(comando.Length - 1, 1) <> "/" Then
            comando = comando & "/"
        End If

        ListBox6.Items.Clear()

        ' ListBox6 starts each send with the command text and gets the reply lines added
        ' afterwards.
        ListBox6.Items.Add("COMANDO inviato: ")
        ListBox6.Items.Add(comando)
        Dim EsitoInvio As Boolean = False
        If CommType = 1 Then
            EsitoInvio = InviaUnoRS232(comando)
        ElseIf CommType = 2 Then
            EsitoInvio = InviaUnoUDP(comando)
        ElseIf CommType = 3 Then
            EsitoInvio = InviaUnoTCP(comando)
        ElseIf CommType = 4 Then
            EsitoInvio = InviaUnoTCP_DCR(comando)
        End If
        ' The wait cursor is set after the sender returns, and the default cursor is restored on
        ' every branch below.
        Me.Cursor = Cursors.WaitCursor
        If EsitoInvio = False Then
            Me.Cursor = Cursors.Default

            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Invio Comando " & comando & " a stampante non riuscito!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            ListBox6.Items.Add("RISPOSTA ricevuta:")
            ListBox6.Items.Add("Nessuna")

        Else
            ' Only "00" counts as success here; the full reply is listed in both cases, and on
            ' other codes it is followed by the decoded code and description.
            Dim Codice As String = RitornaCom.Substring(0, 2)
            If Codice = "00" Then
                ListBox6.Items.Add("RISPOSTA ricevuta:")
                ListBox6.Items.Add(RitornaCom)
            Else
                DammiPostaction(Codice)
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Invio Comando a stampante non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione, MsgBoxStyle.Critical, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                ListBox6.Items.Add("RISPOSTA ricevuta:")
                ListBox6.Items.Add(RitornaCom)
                ListBox6.Items.Add("CODICE: " & MsgCodice)
                ListBox6.Items.Add(MsgDescrizione)
            End If
        End If
        Me.Cursor = Cursors.Default
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    Private Sub Button89_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button89.Click
        'btnCancellaRispostaTec
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ' Only the log list is cleared; the typed command in TextBox122 stays.
        ListBox6.Items.Clear()

    End Sub

    Private Sub Button86_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button86.Click
        'btnApriFileComandi
        Dim filename As String
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        filename = ""
        ' The filter accepts any extension; the file content is checked only when Button88 reads
        ' it.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "File Comandi (*.*)|*.*"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK _
        Then
            filename = OpenFileDialog1.FileName
        End If
        ' A cancelled dialog leaves filename empty, so the path already in TextBox123 is kept.
        If filename.Length = 0 Then
            Exit Sub
        End If
        TextBox123.Text = filename
    End Sub

    Private Sub Button88_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button88.Click
        'btnInviaComandiFile
        Dim linea As String
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ' The lock is taken before the confirmation prompt, and the No branch below releases it
        ' and restarts Timer2.
        If LockKey = True Then Exit Sub
        If TextBox123.Text.Trim.Length = 0 Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Indicare la cartella e il nome del file da inviare alla stampante!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            TextBox123.Focus()
            Exit Sub
        End If
        LockKey = True
        Timer2.Enabled = False
        Dim nomefile As String = TextBox123.Text.Trim
        Dim risposta As MsgBoxResult
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        End If
        risposta = MsgBox("ATTENZIONE!! Si conferma l'invio del file " & nomefile & " alla stampante?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Richiesta di Conferma")
        If BloccaAudio = False Then
            My.Computer.Audio.Stop()
        End If
        ' Declining restores only LockKey and Timer2 because DisabilitaTastiDisplay has not run
        ' yet.
        If risposta = MsgBoxResult.No Then
            LockKey = False
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        DisabilitaTastiDisplay()

        linea = ""
        Dim EsistonoErrori As Boolean = False
        ' The whole file is read into ListBox11 before any command is sent, so a read error stops
        ' the job before anything reaches the printer.
        ListBox11.Items.Clear()
        Try
            Using fread As New StreamReader(nomefile, System.Text.Encoding.Default)
                Do While Not fread.EndOfStream
                    linea = fread.ReadLine()
                    ' Empty lines are skipped, so a file with only blank lines reaches the "no
                    ' commands" message below.
                    If linea.Length > 0 Then
                        ListBox11.Items.Add(linea)
                    End If
                Loop
            End Using
        Catch ex As Exception
            ' Any exception while opening or reading, such as a missing path, only sets the flag;
            ' the reason is not shown to the user.
            EsistonoErrori = True
        End Try
        If EsistonoErrori = True Then
            Me.Cursor = Cursors.Default
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            End If
            MsgBox("ATTENZIONE!! Errore nella lettura del file! Verificare che il file contenga comandi SF20 con struttura corretta.", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            LockKey = False
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        End If
        ' With no lines buffered the job ends with the same restore steps as the read-error case.
        If ListBox11.Items.Count = 0 Then
            Me.Cursor = Cursors.Default
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            End If
            MsgBox("ATTENZIONE!! Nessun comando all'interno del file selezionato! Verificare che il file contenga comandi SF20 con struttura corretta.", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            LockKey = False
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        End If

        Dim EsitoInvio As Boolean = False
        Dim comando As String = ""
        ' Lines are sent in file order, one command per line, with the same trailing "/" rule as
        ' Button87.
        For i As Integer = 0 To ListBox11.Items.Count - 1
            comando = ListBox11.Items(i).ToString.Trim
            If comando.Substring(comando.Length - 1, 1) <> "/" Then
                comando = comando & "/"
            End If
            If CommType = 1 Then
                EsitoInvio = InviaUnoRS232(comando)
            ElseIf CommType = 2 Then
                EsitoInvio = InviaUnoUDP(comando)
            ElseIf CommType = 3 Then
                EsitoInvio = InviaUnoTCP(comando)
            ElseIf CommType = 4 Then
                EsitoInvio = InviaUnoTCP_DCR(comando)
            End If
            ' A failed send stops the whole job at that line; lines before it have already gone to
            ' the printer and are not sent again.
            If EsitoInvio = False Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                End If
                MsgBox("ATTENZIONE!! Errore nell'invio del file Comandi SF20! Verificare il contenuto del file e riprovare...", MsgBoxStyle.Critical, "Errore")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                LockKey = False
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            Else 'EsitoInvio =true
                Dim rispostaStampante As String = RitornaCom
                Dim Codice As String = rispostaStampante.Substring(0, 2)
                ' Codes other than "00" are either retried or stop the job. The retry codes
                ' decrease i here, and the Next below adds one back, so the same line is sent
                ' again.
                If Codice <> "00" Then
                    ' For "1A" the line is resent after a 50 ms pause with no message. There is no
                    ' retry limit, so this repeats as long as the printer keeps answering "1A".
                    If Codice = "1A" Then
                        i = i - 1
                        Threading.Thread.Sleep(50)
                    End If
                    'carta esaurita
                    If Codice = cPaperEnd Then
                        Me.Cursor = Cursors.Default
                        If BloccaAudio = False Then
                            My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        End If
                        MsgBox("ATTENZIONE!! Invio File a stampante interrotto per mancanza CARTA! Inserire la carta e chiudere il messaggio per riprendere l'invio.", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then
                            My.Computer.Audio.Stop()
                        End If
                        Me.Cursor = Cursors.WaitCursor
                        i = i - 1
                    End If
                    'sportello aperto
                    If Codice = cSpoOpen Then
                        Me.Cursor = Cursors.Default
                        If BloccaAudio = False Then
                            My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        End If
                        MsgBox("ATTENZIONE!! Invio File a stampante interrotto per SPORTELLO APERTO! Chiudere lo sportello e chiudere poi il messaggio per riprendere l'invio...", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then
                            My.Computer.Audio.Stop()
                        End If
                        Me.Cursor = Cursors.WaitCursor
                        i = i - 1
                    End If
                    'display disconnesso
                    If Codice = cDispNok Then
                        Me.Cursor = Cursors.Default
                        If BloccaAudio = False Then
                            My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        End If
                        MsgBox("ATTENZIONE!! Invio File a stampante interrotto per DISPLAY DISCONNESSO! Connettere il display e chiudere il messaggio per riprendere l'invio...", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then
                            My.Computer.Audio.Stop()
                        End If
                        Me.Cursor = Cursors.WaitCursor
                        i = i - 1
                    End If
                    ' The retry codes skip the abort below; any other code ends the job.
                    If Codice = "1A" Or Codice = cPaperEnd Or Codice = cSpoOpen Or Codice = cDispNok Then Continue For
                    ' DammiPostaction fills PostActionError, which the abort message shows in
                    ' lower case.
                    DammiPostaction(Codice)
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then
                        My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    End If
                    MsgBox("ATTENZIONE!! Invio file alla stampante non riuscito!  Errore in Risposta: " & PostActionError.ToLower & ". L'operazione è abbandonata!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then
                        My.Computer.Audio.Stop()
                    End If
                    LockKey = False
                    AbilitaTastiDisplay()
                    Timer2.Interval = 200
                    Timer2.Enabled = True
                    Exit Sub
                End If
            End If 'EsitoInvio
        Next


        ' Reached only when every line got a "00" reply, including lines that were resent.
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        End If
        MsgBox("ATTENZIONE!! Invio file alla stampante eseguito con successo!", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then
            My.Computer.Audio.Stop()
        End If
        LockKey = False
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub

    Private Sub Button412_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button412.Click
        'btnImpostaTecnico
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ChiudiPannelliTec()
        TastoSeloTec = 12
        SettaColoreTastiTec()
        ' Each character of TecnicoAttiva from position 0 to 11 maps to CheckBox1 to CheckBox12. A
        ' "0" checks the box and any other character leaves it unchecked, so "0100..." checks
        ' CheckBox1 and CheckBox3 but not CheckBox2. TecnicoAttiva must have at least 12
        ' characters, or Substring throws.
        CheckBox1.Checked = False
        If TecnicoAttiva.Substring(0, 1) = "0" Then
            CheckBox1.Checked = True
        End If

        CheckBox2.Checked = False
        If TecnicoAttiva.Substring(1, 1) = "0" Then
            CheckBox2.Checked = True
        End If

        CheckBox3.Checked = False
        If TecnicoAttiva.Substring(2, 1) = "0" Then
            CheckBox3.Checked = True
        End If

        CheckBox4.Checked = False
        If TecnicoAttiva.Substring(3, 1) = "0" Then
            CheckBox4.Checked = True
        End If

        CheckBox5.Checked = False
        If TecnicoAttiva.Substring(4, 1) = "0" Then
            CheckBox5.Checked = True
        End If

        CheckBox6.Checked = False
        If TecnicoAttiva.Substring(5, 1) = "0" Then
            CheckBox6.Checked = True
        End If

        CheckBox7.Checked = False
        If TecnicoAttiva.Substring(6, 1) = "0" Then
            CheckBox7.Checked = True
        End If

        CheckBox8.Checked = False
        If TecnicoAttiva.Substring(7, 1) = "0" Then
            CheckBox8.Checked = True
        End If

        CheckBox9.Checked = False
        If TecnicoAttiva.Substring(8, 1) = "0" Then
            CheckBox9.Checked = True
        End If

        CheckBox10.Checked = False
        If TecnicoAttiva.Substring(9, 1) = "0" Then
            CheckBox10.Checked = True
        End If

        CheckBox11.Checked = False
        If TecnicoAttiva.Substring(10, 1) = "0" Then
            CheckBox11.Checked = True
        End If

        CheckBox12.Checked = False
        If TecnicoAttiva.Substring(11, 1) = "0" Then
            CheckBox12.Checked = True
        End If

        ' The panel is shown only after all twelve boxes are set from TecnicoAttiva.
        Panel305.Enabled = True
        Panel305.Visible = True

    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        ' btnChiudiAreaTecnica
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        ' Closes the panels and clears the selected key; LockKey, the display keys and Timer2 are
        ' not touched here.
        ChiudiPannelliTec()
        TastoSeloTec = 0
        SettaColoreTastiTec()
    End Sub

End Class
