' Handles one form button that asks a connected device for its fiscal closures (Chiusure Fiscali)
' and lists each one's transmission state, searching either by a range of closure numbers or by a
' range of days. The handler validates the chosen mode and range and asks for confirmation. It
' then sends one text command per closure or per day through the send routine chosen by CommType
' and reads each reply from the shared RispostaSingleCMD. Replies are split on "/", filtered by
' the display radio buttons, and written to DataGridView1 and to ListBox1–ListBox5 side by side.
' Every failed exchange or exception jumps to the single ErroreRicezione label, which shows a
' generic message or a coded device message.
Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form
#Region ">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> ELENCHI INTER-REMOTO SU TELEMATICHE <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<"

    ''' <summary>
    ''' Entry point for the closure list request. Each path ends either at the Exit Sub after the
    ''' final summary, at an earlier validation Exit Sub, or at ErroreRicezione, which is reached
    ''' only through GoTo. Sounds are always gated by BloccaAudio and stopped once the message box
    ''' that follows them is closed.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        'ELENCHI INTER-REMOTO
        Dim ChiusIniz As Integer = 0
        Dim ChiusFin As Integer = 0
        ' Dates held as YYMMDD integers, e.g. 15 March 2024 gives 240315 and 5 March 2005 gives
        ' 50305, so ordinary integer comparison orders them within one century.
        Dim dataini As Int64 = 0
        Dim datafise As Int64 = 0
        Dim dataoggi As Int64 = 0
        ' Text of the confirmation question, chosen by the search mode.
        Dim CampoProb As String = ""
        Dim i As Integer = 0
        Dim CMD As String = ""
        ' Next DataGridView1 row to fill; it equals the number of rows added since the grid was
        ' cleared.
        Dim RigHead As Integer = 0
        ' Result of the last send routine; the code treats False as a failed exchange and True as
        ' a reply ready for parsing.
        Dim Errore As Boolean = False
        Dim strPrint As String = ""
        Dim resp As String = ""
        ' Receives the "/"-separated fields of each reply; Split replaces this array, so indexes
        ' 0–4 are read from whatever the reply held.
        Dim dati(5) As String
        Dim datatra As String = ""
        Dim datafis As String = ""
        Dim datatraini As String = ""
        Dim datatrafin As String = ""
        Dim numchfisc As String = ""
        ' Loop flag reused twice: first to build the list of days, then to keep asking for further
        ' closures of the same day.
        Dim NoTrasmesse As Boolean = True
        Dim DataTemp As String = ""
        ' Set when a reply reports closure number "0", meaning no closure was found; such replies
        ' are never shown.
        Dim Errore2 As Boolean = False
        ' First two characters of a follow-up reply; "00" ends the follow-up loop for the current
        ' day.
        Dim Cod2CifreErrore As String = ""
        '#######################
        'Modalità RICERCA PER DATA O PER CHIUSURA
        '#######################
        If RadioButton1.Checked = False And RadioButton2.Checked = False Then
            'Non è stata ancora selezionata una delle modalita' di ricerca
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            ' With neither mode selected the handler stops here, before any device traffic.
            MsgBox("ATTENZIONE!! Selezionare il metodo di ricerca tra ricerca per Chiusura Fiscale o ricerca per Data!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            RadioButton1.Focus()
            Exit Sub
        Else
            ' RadioButton1 selects closure-number mode; otherwise RadioButton2 (date mode) must be
            ' the one checked.
            If RadioButton1.Checked = True Then
                'Modalita' di ricerca per Chiusura Fiscale
                If NumericUpDown4.Value = 0 Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    ' Zero is rejected because closure numbers start from 1; this also guarantees
                    ' i never reaches zero in the retry logic below.
                    MsgBox("ATTENZIONE!! Selezionare  almeno la Chiusura Fiscale iniziale (Dal numero...)!", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    NumericUpDown4.Focus()
                    Exit Sub
                ElseIf NumericUpDown4.Value > ChiusuraMax Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    ' ChiusuraMax is the latest closure known to the form; both ends of the range
                    ' must not exceed it.
                    MsgBox("ATTENZIONE!! L'ultima Chiusura Fiscale è la " & ChiusuraMax.ToString.Trim & "! Nella Chiusura iniziale indicare una Chiusura Fiscale minore o uguale all'ultima Chiusura Fiscale.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    NumericUpDown4.Focus()
                    Exit Sub
                ElseIf NumericUpDown1.Value > ChiusuraMax Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! L'ultima Chiusura Fiscale è la " & ChiusuraMax.ToString.Trim & "! Nella Chiusura finale indicare una Chiusura Fiscale minore o uguale all'ultima Chiusura Fiscale.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    NumericUpDown1.Focus()
                    Exit Sub

                ElseIf NumericUpDown1.Value < NumericUpDown4.Value Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    ' Only a warning: execution continues and the end value is clamped to the
                    ' start just below.
                    MsgBox("ATTENZIONE!! La Chiusura Fiscale finale indicata è inferiore alla Chiusura Fiscale iniziale! Sarà utilizzata per la ricerca la sola Chiusura Fiscale iniziale.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                End If
                ' Convert.ToInt32 turns the Decimal values of the NumericUpDown controls into loop
                ' bounds.
                ChiusIniz = Convert.ToInt32(NumericUpDown4.Value)
                ChiusFin = Convert.ToInt32(NumericUpDown1.Value)

                ' An end lower than the start collapses the search to the single start closure,
                ' e.g. 12..8 becomes 12..12.
                If ChiusFin < ChiusIniz Then
                    ChiusFin = ChiusIniz
                End If
                ' The difference may be at most 30, so up to 31 closures are requested, e.g.
                ' 10..40 passes and 10..41 is refused.
                If ChiusFin - ChiusIniz > 30 Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! E' consentita la ricerca di massimo 30 Chiusure Fiscali!", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    NumericUpDown1.Focus()
                    Exit Sub
                End If
                ' resp is shown in Label222 on Panel23 while the requests run.
                CampoProb = "ATTENZIONE!! Si conferma la ricerca per Chiusura Fiscale?"
                resp = "Ricerca Chiusure Fiscali per Chiusura in corso..."
            Else
                '#####################################################################################
                'Modalita' di ricerca per Data
                '#######################################################################################
                dataoggi = Convert.ToInt64((Date.Now.Year).ToString.Trim.Substring(2, 2) & (Date.Now.Month).ToString.Trim.PadLeft(2, "0") & (Date.Now.Day).ToString.Trim.PadLeft(2, "0"))
                ' The same YYMMDD encoding is applied to both pickers so the three values can be
                ' compared as integers.
                dataini = Convert.ToInt64((DateTimePicker1.Value.Year).ToString.Trim.Substring(2, 2) & (DateTimePicker1.Value.Month).ToString.Trim.PadLeft(2, "0") & (DateTimePicker1.Value.Day).ToString.Trim.PadLeft(2, "0"))
                datafise = Convert.ToInt64((DateTimePicker2.Value.Year).ToString.Trim.Substring(2, 2) & (DateTimePicker2.Value.Month).ToString.Trim.PadLeft(2, "0") & (DateTimePicker2.Value.Day).ToString.Trim.PadLeft(2, "0"))

                ' Future start or end dates are refused; a start equal to today is accepted.
                If dataini > dataoggi Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! La Data iniziale indicata è superiore alla data odierna! Indicare una Data di ricerca iniziale corretta.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    DateTimePicker1.Focus()
                    Exit Sub

                ElseIf datafise > dataoggi Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    ' The message mentions the start date even though this branch checks the end
                    ' date.
                    MsgBox("ATTENZIONE!! La Data finale indicata è superiore alla data odierna! Indicare una Data di ricerca iniziale corretta.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    DateTimePicker2.Focus()
                    Exit Sub

                ElseIf datafise < dataini Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    ' Only a warning: the end date is clamped to the start on the next line and
                    ' the search continues with a single day.
                    MsgBox("ATTENZIONE!! La Data finale indicata è inferiore alla Data iniziale! Sarà utilizzata per la ricerca la sola Data iniziale.", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()

                End If
                ' After this clamp datafise is never below dataini, so the day list below always
                ' has at least one entry.
                If datafise < dataini Then datafise = dataini
                ' DateDiff counts day boundaries between the picker values, so at most 13 calendar
                ' days (start plus 12) are searched. A clamped end earlier than the start gives a
                ' negative difference and passes.
                If DateDiff(DateInterval.Day, DateTimePicker1.Value, DateTimePicker2.Value) > 12 Then
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! E' consentita la ricerca in un massimo di 12 giorni tra la data iniziale e la data finale!", MsgBoxStyle.Exclamation, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    DateTimePicker2.Focus()
                    Exit Sub
                End If
                CampoProb = "ATTENZIONE!! Si conferma la ricerca per Data?"
                resp = "Ricerca Chiusure Fiscali per Data in corso..."
            End If
            '============================================================
            'Verifiche terminate. Va richiesta la conferma di ricerca
            '============================================================
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            ' Only an explicit No cancels; Yes continues to the device requests.
            Select Case MsgBox(CampoProb, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Richiesta di Conferma")
                Case MsgBoxResult.No
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Exit Sub
            End Select
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            ' Lets pending UI messages run so the closed dialog disappears before the wait cursor
            ' and progress panel appear.
            My.Application.DoEvents()
            Me.Cursor = Cursors.WaitCursor
            Label222.Text = resp
            Panel23.Visible = True
            ' Grid and list boxes are cleared together so their row positions stay aligned;
            ' ListBox1–ListBox5 receive the raw fields 0–4 of the same replies that fill the grid.
            DataGridView1.Rows.Clear()
            ListBox1.Items.Clear()
            ListBox2.Items.Clear()
            ListBox3.Items.Clear()
            ListBox4.Items.Clear()
            ListBox5.Items.Clear()
            ' Label4 is rewritten with the final count only on success and emptied again at
            ' ErroreRicezione.
            Label4.Text = ""
            RigHead = 0
            ' Retry budget for closure mode: a failed exchange is retried up to five times before
            ' giving up, and each successful reply resets it to 5.
            Dim max As Integer = 5
            ' Marks the current exchange as failed; reset at the top of every iteration.
            Dim countdisp As Boolean = False
            If RadioButton1.Checked Then
                'Iterazione per Ricerca per Chiusura con: ChiusIniz = CHIUSURA INIZIALE E ChiusFin = CHIUSURA FINALE
                Try
                    ' One request per closure from ChiusIniz to ChiusFin inclusive; the loop
                    ' variable is also moved back by the retry logic.
                    For i = ChiusIniz To ChiusFin
                        countdisp = False
                        Errore2 = False
                        ' Closure request command, e.g. closure 27 gives "z/27//3/".
                        CMD = "z/" & i.ToString.Trim & "//3/"
                        ' CommType chooses the transport routine; for a value other than 2, 3 or 4
                        ' no routine runs and Errore keeps its previous value.
                        Select Case CommType
                            Case 2
                                Errore = InviaSingleUDP(CMD)
                            Case 3
                                Errore = InviaSingleTCP(CMD)
                            Case 4
                                Errore = InviaSingleTCP_DCR(CMD)
                        End Select
                        If Errore = False Then
                            countdisp = True
                        End If
                        ' Retry of the same closure: i is lowered by one and Continue For raises
                        ' it back. With max 5, closure 7 is sent up to six times before the sixth
                        ' failure jumps to ErroreRicezione.
                        If countdisp Then
                            If max > 0 Then
                                ' Keeps i from going below zero; with the start validated as at
                                ' least 1, it is always true here.
                                If i > 0 Then
                                    i -= 1
                                End If
                                max -= 1
                                Continue For
                            Else
                                GoTo ErroreRicezione
                            End If
                        End If
                        max = 5
                        ' RispostaSingleCMD is filled by the send routine; its first nine
                        ' characters are a header and the data fields start at index 9.
                        strPrint = RispostaSingleCMD
                        ' A reply with nothing after the header is treated as a reception error.
                        If strPrint.Length < 10 Then GoTo ErroreRicezione
                        strPrint = strPrint.Substring(9)
                        ' Expected field order: closure number, closure date DDMMYY, status code,
                        ' transmission date DDMMYY, and a further transmission value that is shown
                        ' unchanged.
                        dati = strPrint.Split("/")
                        numchfisc = dati(0)
                        ' Closure number "0" means the device returned no closure for this
                        ' request; such replies are flagged through Errore2 and not shown.
                        If Not numchfisc = "0" Then
                            ' DDMMYY becomes DD/MM/20YY, e.g. "150324" gives "15/03/2024"; a field
                            ' shorter than four characters throws and the Catch routes to
                            ' ErroreRicezione.
                            datafis = dati(1).Substring(0, 2) & "/" & dati(1).Substring(2, 2) & "/20" & dati(1).Substring(4)
                            ' Status code "1" means not transmitted, "2" means exported, and any
                            ' other value is shown as transmitted.
                            datatra = "Trasmissione OK"
                            If dati(2) = "1" Then
                                datatra = "Non trasmesso"
                            ElseIf dati(2) = "2" Then
                                datatra = "Esportato"
                            End If
                            datatraini = ""
                            ' The transmission date is optional; a blank field leaves the column
                            ' empty instead of failing on Substring.
                            If dati(3).Trim.Length > 0 Then
                                datatraini = dati(3).Substring(0, 2) & "/" & dati(3).Substring(2, 2) & "/20" & dati(3).Substring(4)
                            End If
                            datatrafin = ""
                            If dati(4).Trim.Length > 0 Then
                                datatrafin = dati(4)
                            End If

                        Else
                            datafis = ""
                            datatraini = ""
                            datatrafin = ""
                            datatra = ""
                            Errore2 = True   'Chiusura non trovata nel database locale - FILTRO CON FLAG "NO INFORMAZIONE TROVATA"
                        End If
                        ' Keeps the form responsive and repaints the new rows between device
                        ' requests.
                        My.Application.DoEvents()
                        ' Select Case True takes the first checked display filter (RadioButton3
                        ' all, 4 transmitted, 5 not transmitted, 6 exported); if none is checked,
                        ' nothing is added.
                        Select Case True
                            Case RadioButton3.Checked  'VISUALIZZA OGNI TIPO DI CC FF
                                ' In "show all", the only thing excluded is the not-found reply;
                                ' the other filters exclude it implicitly because its datatra is
                                ' empty.
                                If Not Errore2 Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    ' A row is added before its cells are written through RigHead,
                                    ' which must stay equal to the current row count.
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If
                            Case RadioButton4.Checked  'VISUALIZZA CC FF TRASMESSE
                                If datatra = "Trasmissione OK" Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If
                            Case RadioButton5.Checked  'VISUALIZZA SOLO CC FF NON TRASMESSE
                                If datatra = "Non trasmesso" Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If
                            Case RadioButton6.Checked  'VISUALIZZA SOLO CC FF ESPORTATA
                                If datatra = "Esportato" Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If
                        End Select
                    Next i
                Catch ex As Exception
                    ' Any exception during parsing or sending, such as a short field in Substring,
                    ' ends the whole search through the common error exit.
                    GoTo ErroreRicezione
                End Try
            Else
                '========================================================
                'Iterazione per Ricerca per Data con: dataini = FILTRO TRA (DATA INIZIALE) E datafise = (DATA FINALE)
                Try
                    'LA RICHIESTA PER DATA DEVE PRIMA CONVERTIRE LE DUE DATE UTENTE IN INTERI E CONTARE QUANTE CHIUSURE LOCALI VANNO CERCATE- VERRA' FATTA, CON UN
                    'METODO STEP-BY-STEP UNA CICLICA RICHIESTA DI CHIUSURE, SAPENDO CHE OGNI CHIUSURA CHE NON SARA' STATA TRASMESSA SARA' TROVATA E OTTENUTA COME RISPOSTA.
                    ListBox6.Items.Clear()
                    ' Builds every day from dataini to datafise inclusive; when they are equal,
                    ' only the else branch adds the single day.
                    If datafise > dataini Then
                        Dim DataConv As Date
                        Dim DataSommata As Date
                        NoTrasmesse = True
                        While NoTrasmesse
                            ListBox6.Items.Add(dataini.ToString.Trim)
                            ' The current day is added before this check, so the end day is
                            ' included exactly once.
                            If dataini = datafise Then
                                NoTrasmesse = False
                            Else
                                DataTemp = dataini.ToString.Trim
                                ' A year 2000–2009 date has five digits (e.g. 50305), so it is
                                ' padded back to six before being split into parts.
                                If DataTemp.Length = 5 Then
                                    DataTemp = "0" & DataTemp
                                End If
                                ' YYMMDD is rearranged to 20YY-MM-DD, so 240315 becomes
                                ' "2024-03-15", which CDate reads the same under every culture.
                                DataConv = CDate("20" & DataTemp.Substring(0, 2) & "-" & DataTemp.Substring(2, 2) & "-" & DataTemp.Substring(4, 2))
                                ' Adding one calendar day to a real Date handles month and year
                                ' ends, e.g. 240131 becomes 240201 and 241231 becomes 250101.
                                DataSommata = DateAdd(DateInterval.Day, 1, DataConv)
                                dataini = Convert.ToInt64((DataSommata.Year).ToString.Trim.Substring(2, 2) & (DataSommata.Month).ToString.Trim.PadLeft(2, "0") & (DataSommata.Day).ToString.Trim.PadLeft(2, "0"))
                            End If
                        End While
                    Else
                        ListBox6.Items.Add(dataini.ToString.Trim)
                    End If

                    ' RigHead is reset here as well; the grid was already cleared, so counting
                    ' starts from row 0.
                    RigHead = 0
                    For i = 0 To ListBox6.Items.Count - 1
                        Errore2 = False
                        AltreChiusureInData = False
                        ' Padding restores six digits to years 2000–2009 before the date is
                        ' rearranged.
                        DataTemp = ListBox6.Items(i).ToString.Trim.PadLeft(6, "0")
                        ' Reorders YYMMDD to DDMMYY, e.g. "240315" becomes "150324", which gives
                        ' the command "k/150324//3/".
                        DataTemp = DataTemp.Substring(4, 2) & DataTemp.Substring(2, 2) & DataTemp.Substring(0, 2)
                        CMD = "k/" & DataTemp & "//3/"
                        Select Case CommType
                            Case 2
                                Errore = InviaSingleUDP(CMD)
                            Case 3
                                Errore = InviaSingleTCP(CMD)
                            Case 4
                                Errore = InviaSingleTCP_DCR(CMD)
                        End Select
                        ' Date mode does not retry. A failed exchange whose reply starts with code
                        ' "53" only means that day has no closures and moves on to the next day;
                        ' any other failure ends the search.
                        If Errore = False Then
                            ' A reply shorter than two characters makes Substring throw, and the
                            ' Catch sends that case to ErroreRicezione.
                            If RispostaSingleCMD.Substring(0, 2) = "53" Then
                                Continue For  'IN QUESTO CASO NON ESISTONO ALTRE CHIUSURE IN QUELLA DATA O SUCCESSIVE-
                            End If
                            GoTo ErroreRicezione
                        End If
                        ' Successful replies are parsed with the same header skip, field order and
                        ' formatting as in closure mode.
                        strPrint = RispostaSingleCMD
                        If strPrint.Length < 10 Then GoTo ErroreRicezione
                        strPrint = strPrint.Substring(9)
                        dati = strPrint.Split("/")
                        numchfisc = dati(0)
                        ' As in closure mode, closure number "0" is flagged and hidden by every
                        ' display filter.
                        If Not numchfisc = "0" Then
                            datafis = dati(1).Substring(0, 2) & "/" & dati(1).Substring(2, 2) & "/20" & dati(1).Substring(4)
                            datatra = "Trasmissione OK"
                            If dati(2) = "1" Then
                                datatra = "Non trasmesso"
                            ElseIf dati(2) = "2" Then
                                datatra = "Esportato"
                            End If
                            datatraini = ""
                            If dati(3).Trim.Length > 0 Then
                                datatraini = dati(3).Substring(0, 2) & "/" & dati(3).Substring(2, 2) & "/20" & dati(3).Substring(4)
                            End If
                            datatrafin = ""
                            If dati(4).Trim.Length > 0 Then
                                datatrafin = dati(4)
                            End If
                        Else
                            datatra = ""
                            datafis = ""
                            datatraini = ""
                            datatrafin = ""
                            Errore2 = True
                        End If

                        ' UI refresh between the day request and the possible follow-up requests.
                        My.Application.DoEvents()
                        Select Case True

                            Case RadioButton3.Checked  'VISUALIZZA OGNI TIPO DI CC FF
                                If Not Errore2 Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If

                            Case RadioButton4.Checked  'VISUALIZZA CC FF TRASMESSE
                                If datatra = "Trasmissione OK" Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If

                            Case RadioButton5.Checked  'VISUALIZZA SOLO CC FF NON TRASMESSE
                                If datatra = "Non trasmesso" Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If

                            Case RadioButton6.Checked  'VISUALIZZA SOLO CC FF ESPORTATA
                                If datatra = "Esportato" Then
                                    ListBox1.Items.Add(dati(0))
                                    ListBox2.Items.Add(dati(1))
                                    ListBox3.Items.Add(dati(2))
                                    ListBox4.Items.Add(dati(3))
                                    ListBox5.Items.Add(dati(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1(0, RigHead).Value = numchfisc
                                    DataGridView1(1, RigHead).Value = datafis
                                    DataGridView1(2, RigHead).Value = datatra
                                    DataGridView1(3, RigHead).Value = datatraini
                                    DataGridView1(4, RigHead).Value = datatrafin
                                    RigHead += 1
                                End If
                        End Select
                        'Controlla se ce ne sono altre da richiedere per stessa data
                        If AltreChiusureInData Then
                            ' The follow-up command has no date; it continues the sequence started
                            ' by the last "k/" request.
                            CMD = "*/"
                            NoTrasmesse = True
                            While NoTrasmesse
                                Errore2 = False
                                Select Case CommType
                                    Case 2
                                        Errore = InviaSingleUDP(CMD)
                                    Case 3
                                        Errore = InviaSingleTCP(CMD)
                                    Case 4
                                        Errore = InviaSingleTCP_DCR(CMD)
                                End Select
                                ' A successful follow-up reply is shown first, and only then is
                                ' its two-character code checked to decide whether to continue.
                                If Errore Then
                                    '########################################################################
                                    strPrint = RispostaSingleCMD
                                    ' The code is read before the length check, so a reply shorter
                                    ' than two characters throws here and is caught.
                                    Cod2CifreErrore = strPrint.Substring(0, 2)
                                    If strPrint.Length < 10 Then GoTo ErroreRicezione
                                    strPrint = strPrint.Substring(9)
                                    dati = strPrint.Split("/")
                                    numchfisc = dati(0)
                                    ' The same not-found handling as above: closure "0" empties
                                    ' the display fields and sets Errore2.
                                    If Not numchfisc = "0" Then
                                        datafis = dati(1).Substring(0, 2) & "/" & dati(1).Substring(2, 2) & "/20" & dati(1).Substring(4)
                                        datatra = "Trasmissione OK"
                                        If dati(2) = "1" Then
                                            datatra = "Non trasmesso"
                                        ElseIf dati(2) = "2" Then
                                            datatra = "Esportato"
                                        End If
                                        datatraini = ""
                                        If dati(3).Trim.Length > 0 Then
                                            datatraini = dati(3).Substring(0, 2) & "/" & dati(3).Substring(2, 2) & "/20" & dati(3).Substring(4)
                                        End If
                                        datatrafin = ""
                                        If dati(4).Trim.Length > 0 Then
                                            datatrafin = dati(4)
                                        End If
                                    Else
                                        datatrafin = ""
                                        datafis = ""
                                        datatraini = ""
                                        datatra = ""
                                        Errore2 = True
                                    End If
                                    ' UI refresh between follow-up requests.
                                    My.Application.DoEvents()
                                    Select Case True

                                        Case RadioButton3.Checked  'VISUALIZZA OGNI TIPO DI CC FF
                                            If Not Errore2 Then
                                                ListBox1.Items.Add(dati(0))
                                                ListBox2.Items.Add(dati(1))
                                                ListBox3.Items.Add(dati(2))
                                                ListBox4.Items.Add(dati(3))
                                                ListBox5.Items.Add(dati(4))
                                                DataGridView1.Rows.Add()
                                                DataGridView1(0, RigHead).Value = numchfisc
                                                DataGridView1(1, RigHead).Value = datafis
                                                DataGridView1(2, RigHead).Value = datatra
                                                DataGridView1(3, RigHead).Value = datatraini
                                                DataGridView1(4, RigHead).Value = datatrafin
                                                RigHead += 1
                                            End If

                                        Case RadioButton4.Checked  'VISUALIZZA CC FF TRASMESSE
                                            If datatra = "Trasmissione OK" Then
                                                ListBox1.Items.Add(dati(0))
                                                ListBox2.Items.Add(dati(1))
                                                ListBox3.Items.Add(dati(2))
                                                ListBox4.Items.Add(dati(3))
                                                ListBox5.Items.Add(dati(4))
                                                DataGridView1.Rows.Add()
                                                DataGridView1(0, RigHead).Value = numchfisc
                                                DataGridView1(1, RigHead).Value = datafis
                                                DataGridView1(2, RigHead).Value = datatra
                                                DataGridView1(3, RigHead).Value = datatraini
                                                DataGridView1(4, RigHead).Value = datatrafin
                                                RigHead += 1
                                            End If

                                        Case RadioButton5.Checked  'VISUALIZZA SOLO CC FF NON TRASMESSE
                                            If datatra = "Non trasmesso" Then
                                                ListBox1.Items.Add(dati(0))
                                                ListBox2.Items.Add(dati(1))
                                                ListBox3.Items.Add(dati(2))
                                                ListBox4.Items.Add(dati(3))
                                                ListBox5.Items.Add(dati(4))
                                                DataGridView1.Rows.Add()
                                                DataGridView1(0, RigHead).Value = numchfisc
                                                DataGridView1(1, RigHead).Value = datafis
                                                DataGridView1(2, RigHead).Value = datatra
                                                DataGridView1(3, RigHead).Value = datatraini
                                                DataGridView1(4, RigHead).Value = datatrafin
                                                RigHead += 1
                                            End If

                                        Case RadioButton6.Checked  'VISUALIZZA SOLO CC FF ESPORTATA
                                            If datatra = "Esportato" Then
                                                ListBox1.Items.Add(dati(0))
                                                ListBox2.Items.Add(dati(1))
                                                ListBox3.Items.Add(dati(2))
                                                ListBox4.Items.Add(dati(3))
                                                ListBox5.Items.Add(dati(4))
                                                DataGridView1.Rows.Add()
                                                DataGridView1(0, RigHead).Value = numchfisc
                                                DataGridView1(1, RigHead).Value = datafis
                                                DataGridView1(2, RigHead).Value = datatra
                                                DataGridView1(3, RigHead).Value = datatraini
                                                DataGridView1(4, RigHead).Value = datatrafin
                                                RigHead += 1
                                            End If
                                    End Select
                                    ' Code "00" marks the last closure of the day; any other code
                                    ' on a successful reply keeps the loop asking.
                                    If Cod2CifreErrore = "00" Then
                                        '##############################################################
                                        'Sono state inviate tutte le chiusure del giorno in questione
                                        '##############################################################
                                        NoTrasmesse = False
                                    End If
                                Else
                                    ' On a failed follow-up exchange, only a reply of exactly "53"
                                    ' ends the loop normally; any other reply goes to the error
                                    ' exit.
                                    If RispostaSingleCMD = "53" Then
                                        '##############################################################
                                        'Sono state inviate tutte le chiusure del giorno in questione
                                        '##############################################################
                                        NoTrasmesse = False
                                    Else
                                        'Errore 
                                        GoTo ErroreRicezione
                                    End If
                                End If
                            End While
                        End If
                    Next i
                Catch ex As Exception
                    GoTo ErroreRicezione
                End Try
            End If
            'Visualizza il totale dei record trovati
            Label4.Text = ListBox1.Items.Count.ToString.Trim
            Me.Cursor = Cursors.Default
            Label222.Text = ""
            Panel23.Visible = False
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            ' Success is reported even when the filters left nothing to show; only the message
            ' text differs.
            If ListBox1.Items.Count > 0 Then
                MsgBox("ATTENZIONE!! Ricerca Chiusure Fiscali eseguita con successo. Le Chiusure Fiscali trovate sono state inserite nell'elenco.", MsgBoxStyle.Exclamation, "Avviso")
            Else
                MsgBox("ATTENZIONE!! Ricerca Chiusure Fiscali eseguita con successo. Nessuna Chiusura Fiscale trovata per la selezione inserita.", MsgBoxStyle.Exclamation, "Avviso")
            End If
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            ' Leaves before ErroreRicezione, so that label runs only when reached by GoTo.
            Exit Sub
        End If
' Common error exit: restores the cursor, clears the progress panel and the count, then reports
' the failure.
ErroreRicezione:
        Me.Cursor = Cursors.Default
        Label4.Text = ""
        Label222.Text = ""
        Panel23.Visible = False
        '#########################
        'Errore di ricezione dati
        '#########################
        If Not RispostaSingleCMD.Length = 2 Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscali non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        Else
            'Errore invio CMD
            DammiPostaction(RispostaSingleCMD)
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta Chiusure Fiscali non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        End If
    End Sub

#End Region
End Class
