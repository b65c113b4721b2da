' Reads data from a device over whichever transport CommType selects, and collects the received
' lines into the shared Bufferdati string. RicercaPerData and RicercaPerDataNew request a date
' range, and RicercaDaily requests the documents of the day that is still open. Each routine
' follows the same exchange. It sends an opening "@/…" command, then repeats a "*" command, adding
' each successful reply's payload to Bufferdati, until a failed reply of exactly "52" or "51" ends
' the loop. On any other failure it shows a warning, plays a sound unless BloccaAudio is set, sets
' lErrore to True and leaves, so callers should check lErrore before using Bufferdati.
Imports telreRio.Module1
Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    Private Sub RicercaPerData()

        lErrore = False
        Cursor = Cursors.WaitCursor

        ' The check uses ToUpper, so "HYDRA" matches in any case. TipoDFGE lives in Module1, so
        ' this reset carries over to RicercaPerDataNew and RicercaDaily, which never set it
        ' themselves.
        If Modello.ToUpper.Contains("HYDRA") = False Then TipoDFGE = 0 'In center solo descrizione estesa

        ' Each part is padded to two digits, so both strings always have the shape dd/mm/yyyy.
        Dim d1 As String = DateTimePicker1.Value.Day.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker1.Value.Month.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker1.Value.Year.ToString.Trim
        Dim d2 As String = DateTimePicker2.Value.Day.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker2.Value.Month.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker2.Value.Year.ToString.Trim

        ' Positions 0, 3 and 8 take the day, the month and the last two year digits, turning
        ' dd/mm/yyyy into ddmmyy. This relies on the year having four digits.
        Dim nData1 As String = d1.Substring(0, 2) & d1.Substring(3, 2) & d1.Substring(8, 2)
        Dim nData2 As String = d2.Substring(0, 2) & d2.Substring(3, 2) & d2.Substring(8, 2)

        Label222.Text = "Richiesta Dati al DFGE per Data"
        Panel23.Visible = True
        ' Lets the label and panel repaint before the send call blocks the UI thread.
        My.Application.DoEvents()

        Dim LastCMD As String
        ' Gives "@/3/0////ddmmyy/ddmmyy/N/", where N is TipoDFGE, which is either the value it
        ' already had or the 0 set above.
        LastCMD = "@/3/0////" & nData1 & "/" & nData2 & "/" & TipoDFGE.ToString.Trim & "/"
        Label222.Text = "Aquisizione dati dalla data " & d1 & " alla data " & d2 & " in corso..."

        My.Application.DoEvents()

        Dim bEsito As Boolean = False
        Dim MSG As String = ""

        ' A CommType outside 1 to 4 sends nothing and leaves bEsito False, so it goes through the
        ' failure branch below.
        If CommType = 1 Then
            bEsito = InviaSingleRS232(LastCMD)
        ElseIf CommType = 2 Then
            bEsito = InviaSingleUDP(LastCMD)
        ElseIf CommType = 3 Then
            bEsito = InviaSingleTCP(LastCMD)
        ElseIf CommType = 4 Then
            bEsito = InviaSingleTCP_DCR(LastCMD)
        End If

        If bEsito = False Then

            Cursor = Cursors.Default
            Label222.Text = ""
            Panel23.Visible = False
            ' A reply of exactly two characters is treated as a code. It is passed to
            ' DammiPostaction and the message shows MsgCodice and MsgDescrizione. Any other length
            ' gets the generic warning.
            If RispostaSingleCMD.Length <> 2 Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta dati per Data non riuscita! Si prega di riprovare...", vbExclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
            Else
                DammiPostaction(RispostaSingleCMD)
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta dati per Data non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
            End If

            lErrore = True

        Else

            ' Contatore allows one empty failed reply in a row. The first one drops it from 2 to 1
            ' and retries. A second one fails the Length = 0 And Contatore > 1 test and falls to
            ' the generic read error. Each good line puts it back to 2.
            Dim Contatore As Integer = 2
            LastCMD = "*/"
            Dim Riga As Integer = 1
            ' loopy is never cleared. The loop ends only through Exit Do on "52"/"51" or Exit Sub
            ' on an error.
            Dim loopy As Boolean = True

            Bufferdati = ""

            Do While loopy = True

                Label222.Text = "Lettura dati per Data - Riga: " & Riga.ToString.Trim & "..."

                My.Application.DoEvents()

                If CommType = 1 Then
                    bEsito = InviaSingleRS232(LastCMD)
                ElseIf CommType = 2 Then
                    bEsito = InviaSingleUDP(LastCMD)
                ElseIf CommType = 3 Then
                    bEsito = InviaSingleTCP(LastCMD)
                ElseIf CommType = 4 Then
                    bEsito = InviaSingleTCP_DCR(LastCMD)
                End If

                If bEsito = False Then

                    MSG = RispostaSingleCMD

                    ' Uses And, not AndAlso, but both operands are plain comparisons, so
                    ' evaluating both has no side effect.
                    If MSG.Length = 0 And Contatore > 1 Then
                        Contatore = 1
                    ElseIf MSG = "52" OrElse MSG = "51" Then
                        Exit Do
                    Else

                        If MSG.Length = 2 Then
                            DammiPostaction(MSG)
                            Label222.Text = ""
                            Panel23.Visible = False
                            Cursor = Cursors.Default
                            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Richiesta dati per Data non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical, "Avviso")
                            If BloccaAudio = False Then My.Computer.Audio.Stop()
                        Else
                            Label222.Text = ""
                            Panel23.Visible = False
                            Cursor = Cursors.Default
                            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Errore durante la lettura dei dati per Data dal giornale elettronico! Si prega di riprovare...", vbCritical, "Avviso")
                            If BloccaAudio = False Then My.Computer.Audio.Stop()
                        End If

                        lErrore = True

                        ' Exit Sub leaves Bufferdati holding the lines read before the error.
                        Exit Sub

                    End If

                Else

                    MSG = RispostaSingleCMD

                    ' Drops a 9-character header and the final character. A successful reply must
                    ' be at least 10 characters long, or the second Substring throws. For a
                    ' 15-character reply, 6 characters are left after the header and 5 are stored.
                    MSG = MSG.Substring(9)
                    MSG = MSG.Substring(0, (MSG.Length - 1))
                    Bufferdati = Bufferdati & MSG & vbCrLf

                    Riga = Riga + 1
                    Contatore = 2

                End If

            Loop

            Label222.Text = ""
            Panel23.Visible = False
            Cursor = Cursors.Default

        End If

    End Sub

    Private Sub RicercaPerDataNew()

        lErrore = False
        Cursor = Cursors.WaitCursor

        Dim d1 As String = DateTimePicker1.Value.Day.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker1.Value.Month.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker1.Value.Year.ToString.Trim
        Dim d2 As String = DateTimePicker2.Value.Day.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker2.Value.Month.ToString.Trim.PadLeft(2, "0") & "/" & DateTimePicker2.Value.Year.ToString.Trim
        Dim nData1 As String = d1.Substring(0, 2) & d1.Substring(3, 2) & d1.Substring(8, 2)
        Dim nData2 As String = d2.Substring(0, 2) & d2.Substring(3, 2) & d2.Substring(8, 2)
        Label222.Text = "Richiesta Dati al DFGE per Data"
        Panel23.Visible = True
        My.Application.DoEvents()

        Dim LastCMD As String
        LastCMD = "@/3/0////" & nData1 & "/" & nData2 & "/" & TipoDFGE.ToString.Trim & "/"
        Label222.Text = "Aquisizione dati dalla data " & d1 & " alla data " & d2 & " in corso..."

        My.Application.DoEvents()

        Dim bEsito As Boolean = False
        Dim MSG As String = ""

        If CommType = 1 Then
            bEsito = InviaSingleRS232(LastCMD)
        ElseIf CommType = 2 Then
            bEsito = InviaSingleUDP(LastCMD)
        ElseIf CommType = 3 Then
            bEsito = InviaSingleTCP(LastCMD)
        ElseIf CommType = 4 Then
            bEsito = InviaSingleTCP_DCR(LastCMD)
        End If

        If bEsito = False Then

            Cursor = Cursors.Default
            Label222.Text = ""
            Panel23.Visible = False
            If RispostaSingleCMD.Length <> 2 Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta dati per Data non riuscita! Si prega di riprovare...", vbExclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
            Else
                DammiPostaction(RispostaSingleCMD)
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta dati per Data non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
            End If

            lErrore = True

        Else

            Dim count As Integer = 0
            ' Esito does the same job as Contatore in RicercaPerData: one empty failed reply is
            ' retried, and a second one in a row is an error.
            Dim Esito As Integer = 2
            ' Each exchange asks for a batch of lines rather than a single line.
            LastCMD = "*//10/"
            Dim Riga As Integer = 1
            Dim TotRighe As Integer = 10
            Dim ch As String = ""
            Dim loopy As Boolean = True
            Dim ricezione As Boolean = True

            Bufferdati = ""

            Do While loopy = True

                Label222.Text = "Lettura dati per Data - Righe: " & Riga.ToString.Trim & " - " & TotRighe & "..."

                My.Application.DoEvents()

                If CommType = 1 Then
                    bEsito = InviaSingleRS232(LastCMD)
                ElseIf CommType = 2 Then
                    bEsito = InviaSingleUDP(LastCMD)
                ElseIf CommType = 3 Then
                    bEsito = InviaSingleTCP(LastCMD)
                ElseIf CommType = 4 Then
                    bEsito = InviaSingleTCP_DCR(LastCMD)
                End If

                If bEsito = False Then

                    MSG = RispostaSingleCMD

                    If MSG.Length = 0 And Esito > 1 Then
                        Esito = 1
                    ElseIf MSG = "52" OrElse MSG = "51" Then
                        Exit Do
                    Else

                        If MSG.Length = 2 Then
                            DammiPostaction(MSG)
                            Label222.Text = ""
                            Panel23.Visible = False
                            Cursor = Cursors.Default
                            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Richiesta dati per Data non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical, "Avviso")
                            If BloccaAudio = False Then My.Computer.Audio.Stop()
                        Else
                            Label222.Text = ""
                            Panel23.Visible = False
                            Cursor = Cursors.Default
                            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                            MsgBox("ATTENZIONE!! Errore durante la lettura dei dati per Data dal giornale elettronico! Si prega di riprovare...", vbCritical, "Avviso")
                            If BloccaAudio = False Then My.Computer.Audio.Stop()
                        End If

                        lErrore = True

                        Exit Sub

                    End If

                Else

                    MSG = RispostaSingleCMD

                    MSG = MSG.Substring(9)
                    ' Cuts the payload at its last "/" and appends "||", so the final record is
                    ' closed like the others. For example, "A||B||C/" becomes "A||B||C||", which
                    ' splits into A, B and C. If there is no "/", the text is kept as is.
                    count = MSG.LastIndexOf("/")
                    If count > -1 Then
                        MSG = MSG.Substring(0, count) & "||"
                    End If

                    ricezione = True

                    ' Pulls one "||"-terminated record per pass and counts it in Riga. Text after
                    ' the last "||" is discarded when no further separator is found.
                    Do While ricezione = True

                        If MSG.Length = 0 Then

                            ricezione = False

                        Else

                            count = MSG.IndexOf("||")

                            If count > -1 Then
                                ch = MSG.Substring(0, count)
                                MSG = MSG.Substring(count + 2)
                                Bufferdati = Bufferdati & ch & vbCrLf
                                Riga = Riga + 1
                            Else
                                MSG = ""
                            End If

                        End If

                    Loop

                    ' Used only for the progress label. After a first batch of 10 records Riga is
                    ' 11, so the label reads "Righe: 11 - 20".
                    TotRighe = Riga + 9

                    Esito = 2

                End If

            Loop

            Label222.Text = ""
            Panel23.Visible = False
            Cursor = Cursors.Default

        End If

    End Sub

    ''' <summary>
    ''' First checks the open day with "X/". It stops if a document is open or if all three counts
    ''' are zero, and otherwise fetches the day's documents line by line.
    ''' </summary>
    Private Sub RicercaDaily()

        lErrore = False
        Cursor = Cursors.WaitCursor

        Label222.Text = "Richiesta Documenti giornata aperta in corso..."

        Panel23.Visible = True
        My.Application.DoEvents()

        Dim bEsito As Boolean = False
        ' If this send fails, or its reply is under 10 characters, control skips to the shared
        ' failure block at the end of the routine.
        Dim LastCMD As String = "X/"
        Dim MSG As String = ""
        If CommType = 1 Then
            bEsito = InviaSingleRS232(LastCMD)
        ElseIf CommType = 2 Then
            bEsito = InviaSingleUDP(LastCMD)
        ElseIf CommType = 3 Then
            bEsito = InviaSingleTCP(LastCMD)
        ElseIf CommType = 4 Then
            bEsito = InviaSingleTCP_DCR(LastCMD)
        End If

        If bEsito = True Then

            MSG = RispostaSingleCMD

            If MSG.Length >= 10 Then

                ' The payload after the 9-character header holds up to five "/"-terminated fields.
                ' Field 0 is a flag, and fields 1, 3 and 4 are counts. For example, "0/3/5/0/1/"
                ' gives MSG0 "0", num1 3, num2 0 and num3 1.
                MSG = MSG.Substring(9)
                Dim MSG0 As String = ""
                Dim MSG1 As String = ""
                Dim MSG2 As String = ""
                Dim mCurrPos As Integer = 0
                Dim text1 As String = ""
                Dim num1 As Long = 0
                Dim num2 As Long = 0
                Dim num3 As Long = 0
                Dim MSGind As Integer = 0

                For index As Integer = 0 To 4

                    ' InStr is 1-based, so Substring(0, mCurrPos - 1) is the text before the slash
                    ' and Substring(mCurrPos) resumes just after it.
                    mCurrPos = InStr(1, MSG, "/", CompareMethod.Text)

                    If mCurrPos > 0 Then
                        If MSGind = 0 Then
                            MSG0 = MSG.Substring(0, mCurrPos - 1).Trim
                        ElseIf MSGind = 1 Then
                            MSG1 = MSG.Substring(0, mCurrPos - 1).Trim
                            ' An empty field leaves its count at 0. A non-empty field that is not
                            ' an integer makes Convert.ToInt32 throw.
                            If MSG1.Length > 0 Then num1 = Convert.ToInt32(MSG1)
                        ElseIf MSGind = 2 Then
                            MSG2 = MSG.Substring(0, mCurrPos - 1).Trim
                        ElseIf MSGind = 3 Then
                            text1 = MSG.Substring(0, mCurrPos - 1).Trim
                            If text1.Length > 0 Then num2 = Convert.ToInt32(text1)
                        ElseIf MSGind = 4 Then
                            text1 = MSG.Substring(0, mCurrPos - 1).Trim
                            If text1.Length > 0 Then num3 = Convert.ToInt32(text1)
                        End If
                        MSG = MSG.Substring(mCurrPos)
                    End If

                    ' MSGind advances even when no slash is found, so a missing separator leaves
                    ' that field and every later field at their defaults.
                    MSGind = MSGind + 1

                Next

                ' This test comes before the count check, so an open document stops the read even
                ' when documents exist.
                If MSG0 = "1" Then
                    'Errore essendoci un documento aperto chiuderlo
                    Label222.Text = ""
                    Panel23.Visible = False
                    Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! E' presente un documento aperto! Si prega di chiudere il documento e riprovare...", vbExclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    lErrore = True
                    Exit Sub
                End If

                ' There is nothing to fetch only when all three counts are zero. Any single
                ' non-zero count continues.
                If num1 = 0 And num2 = 0 And num3 = 0 Then
                    Label222.Text = ""
                    Panel23.Visible = False
                    Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Nessuno Scontrino o Fattura o Nota di Credito è al momento presente nella giornata aperta!", vbExclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    lErrore = True
                    Exit Sub
                End If

                ' Uses the shared TipoDFGE without the model check that RicercaPerData performs.
                LastCMD = "@/1/0//////" & Module1.TipoDFGE.ToString.Trim & "/"

                Label222.Text = "Aquisizione documenti della giornata aperta..."
                My.Application.DoEvents()

                If CommType = 1 Then
                    bEsito = InviaSingleRS232(LastCMD)
                ElseIf CommType = 2 Then
                    bEsito = InviaSingleUDP(LastCMD)
                ElseIf CommType = 3 Then
                    bEsito = InviaSingleTCP(LastCMD)
                ElseIf CommType = 4 Then
                    bEsito = InviaSingleTCP_DCR(LastCMD)
                End If

                If bEsito = True Then

                    LastCMD = "*/"
                    Dim Riga As Integer = 1
                    Dim loopy As Boolean = True

                    Bufferdati = ""

                    Do While loopy = True

                        Label222.Text = "Lettura dati documenti della giornata aperta - Riga: " & Riga.ToString.Trim & "..."

                        My.Application.DoEvents()

                        If CommType = 1 Then
                            bEsito = InviaSingleRS232(LastCMD)
                        ElseIf CommType = 2 Then
                            bEsito = InviaSingleUDP(LastCMD)
                        ElseIf CommType = 3 Then
                            bEsito = InviaSingleTCP(LastCMD)
                        ElseIf CommType = 4 Then
                            bEsito = InviaSingleTCP_DCR(LastCMD)
                        End If

                        If bEsito = False Then

                            MSG = RispostaSingleCMD

                            ' Unlike the date routines, there is no retry for an empty reply here.
                            ' An empty failed reply goes straight to the generic read error.
                            If MSG = "52" Or MSG = "51" Then
                                Exit Do
                            End If

                            If MSG.Length = 2 Then
                                DammiPostaction(MSG)
                                Label222.Text = ""
                                Panel23.Visible = False
                                Cursor = Cursors.Default
                                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                                MsgBox("ATTENZIONE!! Richiesta documenti della giornata aperta non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical, "Avviso")
                                If BloccaAudio = False Then My.Computer.Audio.Stop()
                            Else
                                Label222.Text = ""
                                Panel23.Visible = False
                                Cursor = Cursors.Default
                                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                                MsgBox("ATTENZIONE!! Errore durante la lettura dei dati dei documenti della giornata aperta! Si prega di riprovare...", vbCritical, "Avviso")
                                If BloccaAudio = False Then My.Computer.Audio.Stop()
                            End If

                            lErrore = True

                            Exit Sub

                        Else

                            ' A successful reply must be at least 10 characters long, as in
                            ' RicercaPerData: 9 are header and the last is dropped.
                            MSG = RispostaSingleCMD

                            MSG = MSG.Substring(9)
                            MSG = MSG.Substring(0, (MSG.Length - 1))
                            Bufferdati = Bufferdati & MSG & vbCrLf

                            Riga = Riga + 1

                        End If

                    Loop

                    Label222.Text = ""
                    Panel23.Visible = False
                    Cursor = Cursors.Default

                    ' Needed so that a completed read does not fall through into the shared
                    ' failure block below.
                    Exit Sub

                End If

            End If

        End If

        ' Reached when the "X/" exchange fails, when its reply is under 10 characters, or when the
        ' "@/1" request fails. The reply left in RispostaSingleCMD decides between the coded
        ' message and the generic one.
        Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        If RispostaSingleCMD.Length <> 2 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta dati dei documenti della giornata aperta non riuscita! Si prega di riprovare...", vbExclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        Else
            DammiPostaction(RispostaSingleCMD)
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta dati dei documentidella giornata aperta non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

        lErrore = True

    End Sub

End Class
