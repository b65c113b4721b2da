Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The click sound plays before any validation, so it sounds even when the request is then
        ' refused.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ' Checks run in order and only the first failing one is reported; focus then moves to the
        ' control that needs fixing.
        If ComboBox1.SelectedIndex = -1 Then
            ' Audio.Play returns at once, so the warning sound plays while the modal box is open,
            ' and the Stop after MsgBox cuts it off once the user closes the box.
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare il tipo di Documento!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            ComboBox1.Focus()

        ElseIf TextBox1.Text.Trim.Length = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Inserire il numero del Documento!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox1.Focus()

        Else

            ' With RadioButton1 or RadioButton2 a closure number is required; otherwise type index
            ' 0 (a closure document) is refused, because the open day has none.
            If RadioButton1.Checked = True Or RadioButton2.Checked = True Then
                If TextBox2.Text.Trim.Length = 0 Then
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Inserire il numero della Chiusura Giornaliera!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    TextBox2.Focus() : Return
                End If
            Else
                If ComboBox1.SelectedIndex = 0 Then
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Il documento di Chiusura Giornaliera non è presente nella giornata aperta!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    ComboBox1.Focus() : Return
                End If
            End If

            Dim MsgConferma As String = ""
            Dim ComandoRS232 As String = ""
            Dim UtilitaZ As Integer = 0
            Dim UtilitaD As Integer = 0
            Dim SchermoB As MsgBoxResult

            ' When RadioButton3 is checked, TextBox2 is ignored and UtilitaZ stays 0, which sends
            ' the request down the open-day branch below.
            If RadioButton3.Checked = False Then

                ' Non-numeric text or a value outside the Integer range is rejected with a warning.
                If Not Integer.TryParse(TextBox2.Text, UtilitaZ) Then
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Inserire il numero della Chiusura Giornaliera!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    TextBox2.Focus() : Return
                End If

            End If
            ' TryParse accepts zero and negative numbers, so only non-numeric or out-of-range text
            ' is rejected here.
            If Not Integer.TryParse(TextBox1.Text, UtilitaD) Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Inserire il numero del Documento!", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                TextBox1.Focus() : Return
            End If

            ' Any closure number of zero or less, including the 0 left when RadioButton3 is
            ' checked, falls to the open-day branch instead.
            If UtilitaZ > 0 Then        'g.chiusa precisa e doc ns.

                ' The leading command code depends on ModelloNewFW as well as the type index, so
                ' the same type can map to different codes on the two models.
                If ModelloNewFW = False Then

                    If ComboBox1.SelectedIndex = 0 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"

                        ' Each number appears twice. For example, closure 12 and document 34 give
                        ' "@/2/12/12/34/34///0/".
                        ComandoRS232 = "@/2/" & UtilitaZ.ToString.Trim & "/" & UtilitaZ.ToString.Trim & "/" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    ElseIf ComboBox1.SelectedIndex = 1 Or ComboBox1.SelectedIndex = 4 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione del Documento Fiscale numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"

                        ComandoRS232 = "@/2/" & UtilitaZ.ToString.Trim & "/" & UtilitaZ.ToString.Trim & "/" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    ElseIf ComboBox1.SelectedIndex = 2 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione della Fattura numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"

                        ComandoRS232 = "@/4/" & UtilitaZ.ToString.Trim & "/" & UtilitaZ.ToString.Trim & "/" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    ElseIf ComboBox1.SelectedIndex = 3 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione della Nota di Credito numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"

                        ComandoRS232 = "@/6/" & UtilitaZ.ToString.Trim & "/" & UtilitaZ.ToString.Trim & "/" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    End If

                Else

                    ' With ModelloNewFW only type indexes 0 and 1 build a command here.
                    If ComboBox1.SelectedIndex = 0 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"

                        ComandoRS232 = "@/6/" & UtilitaZ.ToString.Trim & "/" & UtilitaZ.ToString.Trim & "/" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    ElseIf ComboBox1.SelectedIndex = 1 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione del Documento Fiscale numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"

                        ComandoRS232 = "@/4/" & UtilitaZ.ToString.Trim & "/" & UtilitaZ.ToString.Trim & "/" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    End If

                End If

            Else        '----------- richiesta del documento della giornata aperta

                ' Open-day commands carry no closure number, and the field after the type code is
                ' left empty. For example, invoice 34 (index 2) on the older model gives
                ' "@/1/2//34/34///0/".
                If ModelloNewFW = False Then

                    If ComboBox1.SelectedIndex = 1 Or ComboBox1.SelectedIndex = 4 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione del Documento Fiscale numero " & TextBox1.Text.Trim & " della giornata aperta?"

                        ComandoRS232 = "@/1/1//" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    ElseIf ComboBox1.SelectedIndex = 2 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione della Fattura numero " & TextBox1.Text.Trim & " della giornata aperta?"

                        ComandoRS232 = "@/1/2//" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    ElseIf ComboBox1.SelectedIndex = 3 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione della Nota di Credito numero " & TextBox1.Text.Trim & " della giornata aperta?"

                        ' Index 3 builds the same command as indexes 1 and 4; only the
                        ' confirmation text differs.
                        ComandoRS232 = "@/1/1//" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    End If

                Else

                    If ComboBox1.SelectedIndex = 1 Then

                        MsgConferma = "ATTENZIONE!! Si conferma la visualizzazione del Documento Fiscale numero " & TextBox1.Text.Trim & " della giornata aperta?"

                        ComandoRS232 = "@/1/1//" & UtilitaD.ToString.Trim & "/" & UtilitaD.ToString.Trim & "///0/"

                    End If

                End If

            End If

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            ' DefaultButton2 makes "No" the default, so pressing Enter cancels instead of starting
            ' the transfer.
            SchermoB = MsgBox(MsgConferma, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

            If SchermoB = MsgBoxResult.No Then Return   '---------- Si esegue se si preme "No" al quesito di conferma

            Me.Cursor = Cursors.WaitCursor

            ListBox1.Items.Clear()
            Label222.Text = "Aquisizione dati documento in corso..."
            Panel23.Visible = True
            ' DoEvents lets the progress panel and label repaint before the send blocks the UI
            ' thread.
            My.Application.DoEvents()

            Dim ControlloSingleCMD As Boolean = False

            '*****************************************************************************************
            '*          ESECUZIONE COMANDO SINGOLO IN BASE AL TIPO SCELTO NELLA FINESTRA DI CONFIG.  *
            '****************************************************************************************
            If CommType = 1 Then
                ' A CommType outside 1 to 4 sends nothing and leaves ControlloSingleCMD False,
                ' which leads to the failure branch using whatever RispostaSingleCMD already
                ' holds.
                ControlloSingleCMD = InviaSingleRS232(ComandoRS232)
            ElseIf CommType = 2 Then
                ControlloSingleCMD = InviaSingleUDP(ComandoRS232)
            ElseIf CommType = 3 Then
                ControlloSingleCMD = InviaSingleTCP(ComandoRS232)
            ElseIf CommType = 4 Then
                ControlloSingleCMD = InviaSingleTCP_DCR(ComandoRS232)
            End If
            '*****************************************************************************************
            If ControlloSingleCMD = True Then

                Dim RigaCSV As String = ""
                ComandoRS232 = "*" & "/"
                Dim IndiceComma As Integer = 0

                Dim ControlloCiclo As Boolean = True

                ' Bufferdati is cleared before the read loop starts.
                Bufferdati = ""

                ' The loop has no count limit; it ends only when a send reports failure.
                While ControlloCiclo = True

                    If CommType = 1 Then
                        ControlloSingleCMD = InviaSingleRS232(ComandoRS232)
                    ElseIf CommType = 2 Then
                        ControlloSingleCMD = InviaSingleUDP(ComandoRS232)
                    ElseIf CommType = 3 Then
                        ControlloSingleCMD = InviaSingleTCP(ComandoRS232)
                    ElseIf CommType = 4 Then
                        ControlloSingleCMD = InviaSingleTCP_DCR(ComandoRS232)
                    End If

                    If ControlloSingleCMD = False Then

                        RigaCSV = RispostaSingleCMD
                        ' A reply of "51" or "52" ends the reading without an error, and the lines
                        ' collected so far stay in the list.
                        If RigaCSV = "52" Or RigaCSV = "51" Then Exit While

                        ' Any other two-character reply is treated as a device code.
                        ' DammiPostaction is given the code, and the message then shows MsgCodice
                        ' and MsgDescrizione.
                        If RigaCSV.Length = 2 Then

                            DammiPostaction(RigaCSV)

                            Label222.Text = ""
                            Panel23.Visible = False
                            Me.Cursor = Cursors.Default

                            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Visualizzazione documento non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                            If BloccaAudio = False Then My.Computer.Audio.Stop()

                        Else

                            Label222.Text = ""
                            Panel23.Visible = False
                            Me.Cursor = Cursors.Default

                            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Errore durante la lettura dei dati dal giornale elettronico! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                            If BloccaAudio = False Then My.Computer.Audio.Stop()

                        End If

                        ' Return skips the cleanup after the loop, so the panel, label and cursor
                        ' are reset inside each error branch instead.
                        Return

                    End If

                    RigaCSV = RispostaSingleCMD
                    ' Each reply loses its first nine characters and then everything from its last
                    ' slash onward. The reply must therefore be longer than nine characters and
                    ' have a slash after that point.
                    RigaCSV = RigaCSV.Substring(9)
                    IndiceComma = RigaCSV.LastIndexOf("/")
                    RigaCSV = RigaCSV.Substring(0, IndiceComma)

                    ' Each line is indented by ten spaces in the list.
                    ListBox1.Items.Add(Space(10) & RigaCSV)

                End While

                ' This point is reached only through the "51"/"52" exit of the loop.
                Label222.Text = ""
                Panel23.Visible = False
                Me.Cursor = Cursors.Default

            Else
                Me.Cursor = Cursors.Default

                Label222.Text = ""
                Panel23.Visible = False
                ' The first command itself failed. A two-character reply is read as a device code
                ' and explained through DammiPostaction; any other length gets a generic message.
                If RispostaSingleCMD.Length <> 2 Then
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Visualizzazione del documento non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                Else

                    DammiPostaction(RispostaSingleCMD)

                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Visualizzazione del documento non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()

                End If

            End If
        End If

    End Sub
End Class
