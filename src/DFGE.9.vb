' Lets the operator send a reprint request for a stored document, with the outcome reported in
' message boxes. Button1_Click checks the document type, document number and daily closure number,
' builds an "@/..." command string, asks for confirmation and sends it through the function chosen
' by CommType. Each message box is framed by a sound from AppPath\audio unless BloccaAudio is set.
' The two text boxes are filtered as the user types: each TextChanged handler calls CheckNum,
' which leaves its verdict in the shared lRitorno field, and the handler reads that field right
' after the call to clear the box on bad input.
Imports System.Data.OleDb
Imports System.IO.Ports
Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Result of the last CheckNum call: True means the checked text held a non-digit. It is only
    ''' meaningful right after CheckNum returns, since each call resets it.
    ''' </summary>
    Private lRitorno As Boolean

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, focusing the control at fault:
    ''' type selected, document number present, closure number present when RadioButton1 or
    ''' RadioButton2 is checked, then both numbers parse as Integer. The command is sent only after
    ''' the user confirms.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' SelectedIndex -1 means no document type was chosen; every other index goes on to the
        ' number checks.
        Select Case ComboBox1.SelectedIndex
            Case -1
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Selezionare il tipo di Documento!", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                ComboBox1.Focus()
            Case Else
                ' Because of Trim, a box holding only spaces counts as empty.
                If TextBox1.Text.Trim.Length = 0 Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Inserire il numero del Documento!", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    TextBox1.Focus()
                Else
                    ' Without either of these buttons the request targets the open day, where
                    ' index 0 is refused.
                    If RadioButton1.Checked Or RadioButton2.Checked Then
                        If TextBox2.Text.Trim.Length = 0 Then
                            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Inserire il numero della Chiusura Giornaliera!", MsgBoxStyle.Exclamation, "Avviso")
                            If Not BloccaAudio Then My.Computer.Audio.Stop()
                            TextBox2.Focus()
                            Exit Sub
                        End If
                    Else
                        If ComboBox1.SelectedIndex = 0 Then
                            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Il documento di Chiusura Giornaliera non è presente nella giornata aperta!", MsgBoxStyle.Exclamation, "Avviso")
                            If Not BloccaAudio Then My.Computer.Audio.Stop()
                            ComboBox1.Focus()
                            Exit Sub
                        End If
                    End If

                    Dim mMessaggio2 As String = ""
                    Dim mcmd As String = ""

                    ' Once parsed, mMDO holds the closure number and mDOC the document number. An
                    ' mMDO of 0 selects the open-day commands below.
                    Dim mMDO As Integer = 0
                    Dim mDOC As Integer = 0
                    ' The text holds only digits; a value above Integer.MaxValue is rejected with a
                    ' warning. With RadioButton3 checked, mMDO stays 0.
                    If Not RadioButton3.Checked AndAlso Not Integer.TryParse(TextBox2.Text, mMDO) Then
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Inserire il numero della Chiusura Giornaliera!", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        TextBox2.Focus()
                        Exit Sub
                    End If
                    ' The document number is parsed the same way, and mDOC appears in every
                    ' command form below.
                    If Not Integer.TryParse(TextBox1.Text, mDOC) Then
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Inserire il numero del Documento!", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        TextBox1.Focus()
                        Exit Sub
                    End If

                    ' Only a positive closure number selects the closed-day commands. For example,
                    ' TextBox2 = "0" passes the empty check and parses, but gives mMDO = 0 and so
                    ' takes the open-day branch.
                    If mMDO > 0 Then
                        ' ModelloNewFW switches the command codes: the same document type maps to
                        ' a different code after "@/", and the ModelloNewFW branch handles only
                        ' indexes 0 and 1.
                        If Not ModelloNewFW Then
                            If ComboBox1.SelectedIndex = 0 Then
                                'MDO
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"
                                ' Closure and document numbers each appear twice, as a from/to
                                ' pair. For example, closure 12 and document 345 give
                                ' "@/2/12/12/345/345///1/".
                                mcmd = "@/2/" & mMDO.ToString.Trim & "/" & mMDO.ToString.Trim & "/" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            ElseIf ComboBox1.SelectedIndex = 1 Or ComboBox1.SelectedIndex = 4 Then
                                'DOC già stampato
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa del Documento Fiscale numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"
                                mcmd = "@/2/" & mMDO.ToString.Trim & "/" & mMDO.ToString.Trim & "/" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            ElseIf ComboBox1.SelectedIndex = 2 Then
                                'FAT già stampata
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa della Fattura numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"
                                ' Index 2 differs from indexes 1 and 4 only in the code after
                                ' "@/": 4 instead of 2.
                                mcmd = "@/4/" & mMDO.ToString.Trim & "/" & mMDO.ToString.Trim & "/" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            ElseIf ComboBox1.SelectedIndex = 3 Then
                                'NDC già stampata
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa della Nota di Credito numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"
                                ' Index 3 uses code 6, which the ModelloNewFW branch uses for
                                ' index 0 instead.
                                mcmd = "@/6/" & mMDO.ToString.Trim & "/" & mMDO.ToString.Trim & "/" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            End If
                        Else
                            If ComboBox1.SelectedIndex = 0 Then
                                'MDO
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"
                                mcmd = "@/6/" & mMDO.ToString.Trim & "/" & mMDO.ToString.Trim & "/" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            ElseIf ComboBox1.SelectedIndex = 1 Then
                                'DOC già stampato
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa del Documento Fiscale numero " & TextBox1.Text.Trim & " della Chiusura Giornaliera numero " & TextBox2.Text.Trim & "?"
                                mcmd = "@/4/" & mMDO.ToString.Trim & "/" & mMDO.ToString.Trim & "/" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            End If
                        End If
                    Else
                        'Giornata aperta
                        If Not ModelloNewFW Then
                            ' Open-day commands carry no closure number, so the field after the
                            ' type code is empty. For document 345 this gives
                            ' "@/1/1//345/345///1/".
                            If ComboBox1.SelectedIndex = 1 Or ComboBox1.SelectedIndex = 4 Then
                                'DOC
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa del Documento Fiscale numero " & TextBox1.Text.Trim & " della giornata aperta?"
                                mcmd = "@/1/1//" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            ElseIf ComboBox1.SelectedIndex = 2 Then
                                'FAT
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa della Fattura numero " & TextBox1.Text.Trim & " della giornata aperta?"
                                ' Only index 2 puts 2 in the third field; indexes 1, 3 and 4 send
                                ' the same string with 1.
                                mcmd = "@/1/2//" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            ElseIf ComboBox1.SelectedIndex = 3 Then
                                'NDC
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa della Nota di Credito numero " & TextBox1.Text.Trim & " della giornata aperta?"
                                mcmd = "@/1/1//" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            End If
                        Else
                            If ComboBox1.SelectedIndex = 1 Then
                                'DOC
                                mMessaggio2 = "ATTENZIONE!! Si conferma la ristampa del Documento Fiscale numero " & TextBox1.Text.Trim & " della giornata aperta?"
                                mcmd = "@/1/1//" & mDOC.ToString.Trim & "/" & mDOC.ToString.Trim & "///1/"
                            End If
                        End If
                    End If

                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
                    ' DefaultButton2 makes No the default, so pressing Enter does not send. Any
                    ' answer other than No goes on to the send.
                    Dim Risposta As MsgBoxResult = MsgBox(mMessaggio2, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    If Risposta = MsgBoxResult.No Then Exit Sub

                    ' linvioSingle stays False when CommType is outside 1 to 4, which leads to the
                    ' failure path below.
                    Dim linvioSingle As Boolean = False

                    ' The wait cursor is set before the send call and restored on both outcomes
                    ' before any message is shown.
                    Me.Cursor = Cursors.WaitCursor
                    ' CommType picks one send function, and each receives the same mcmd. A True
                    ' return is reported as a successful reprint.
                    If CommType = 1 Then
                        'COMMUNICATION: RS232
                        linvioSingle = InviaSingleRS232(mcmd)
                    ElseIf CommType = 2 Then
                        'COMMUNICATION: UDP/IP
                        linvioSingle = InviaSingleUDP(mcmd)
                    ElseIf CommType = 3 Then
                        'COMMUNICATION: TCP/IP
                        linvioSingle = InviaSingleTCP(mcmd)
                    ElseIf CommType = 4 Then
                        linvioSingle = InviaSingleTCP_DCR(mcmd)
                    End If

                    ' Success ends here. The cursor is reset first, so it is not left busy while
                    ' the message box is open.
                    If linvioSingle Then
                        Me.Cursor = Cursors.Default
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Ristampa del documento eseguita con successo!", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Exit Sub
                    End If

                    Me.Cursor = Cursors.Default

                    ' On failure RispostaSingleCMD decides the message. Any length other than 2
                    ' gives a generic message. A two-character reply is passed to DammiPostaction,
                    ' and the message then shows MsgCodice and MsgDescrizione.
                    If RispostaSingleCMD.Length <> 2 Then
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Ristampa del documento non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Exit Sub
                    Else
                        DammiPostaction(RispostaSingleCMD)
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Ristampa del documento non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Exit Sub
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets lRitorno to True when any character is not an ASCII digit (48 to 57) and warns the
    ''' user. An empty or blank value passes.
    ''' </summary>
    Private Sub CheckNum(ByVal dato As String)

        ' Leading and trailing spaces pass because of Trim; both callers have already trimmed as
        ' well.
        dato = dato.Trim

        ' Resetting first means a failure from an earlier call does not carry over.
        lRitorno = False

        If dato.Length > 0 Then

            ' Every character is tested, so pasted text is checked as well.
            For Each c As Char In dato
                ' Codes below 48 or above 57 fall outside '0' to '9'. For example, "12a" fails on
                ' 'a' (97). The loop does not stop early, so the flag can only go from False to
                ' True.
                If Asc(c) < 48 Then
                    lRitorno = True

                ElseIf Asc(c) > 57 Then
                    lRitorno = True

                End If
            Next

        End If

        ' Only one warning is shown per call, however many bad characters there are.
        If lRitorno Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE! I caratteri consentiti sono da 0 a 9!", MsgBoxStyle.Exclamation, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        End If

    End Sub

    ''' <summary>
    ''' Rejected text is cleared entirely, not cut back to its valid part.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Text that changes while linit is True skips the digit check.
        If linit Then Exit Sub
        Dim dato As String = TextBox1.Text.Trim
        CheckNum(dato)
        If lRitorno Then
            ' Clearing raises TextChanged again. That pass sees an empty string, CheckNum accepts
            ' it, and no second warning appears.
            TextBox1.Text = ""
            TextBox1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same filter as TextBox1_TextChanged, applied to the closure number.
    ''' </summary>
    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        If linit Then Exit Sub
        Dim dato As String = TextBox2.Text.Trim
        CheckNum(dato)
        If lRitorno Then
            TextBox2.Text = ""
            TextBox2.Focus()
        End If
    End Sub

End Class
