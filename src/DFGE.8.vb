' Groups the CRLF-separated records in Bufferdati into tagged blocks in BufferTAG, lists one entry
' per block in ListBox2, and shows the text lines of a chosen block in ListBox1. VediDocumentiNew
' builds BufferTAG and the list, keeping each entry's two numbers in ListBox3 and ListBox4 at the
' same index, then selects the first entry and calls DisplayDocu. The ListBox2 handler rebuilds
' the opening and closing tags from those three lists and calls DisplayDocu, or lists every raw
' record for the all-documents entry. The linit flag must be set around selection changes made in
' code so that the handler returns at once.
Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds BufferTAG and all list boxes from Bufferdati, so each call replaces the previous
    ''' results. Consecutive records with the same second field and type form one block, which is
    ''' opened with a tag such as [S 12|3] and closed with [FINE S 12|3].
    ''' </summary>
    Private Sub VediDocumentiNew()
        'Svuoto le eventuali liste
        ListBox2.Items.Clear()
        ListBox1.Items.Clear()
        ListBox3.Items.Clear()
        ListBox4.Items.Clear()
        ListBox5.Items.Clear()
        Dim v(5) As String
        Dim va(5) As String
        Dim IniDocS As Boolean
        Dim DatoTrovato As Boolean

        Dim NDocI As Integer
        Dim TempDati As String
        Dim linebuffer As String
        Dim dataCurr As String
        Dim pos0 As Integer
        Dim docuIni As String
        Dim ZnumFineI As Long
        Dim TipoDocFineI As String
        Dim shortDatoI As String
        Dim DocIni As Boolean
        Dim ZnumFineF As Integer
        Dim NDocIFineF As Long
        Dim TipoDocFineF As String

        ' With no data the lists stay empty and BufferTAG keeps its old content, because the reset
        ' below is skipped.
        If Bufferdati.Length = 0 Then Exit Sub

        BufferTAG = ""

        Me.Cursor = Cursors.WaitCursor

        Label222.Text = "Elaborazione Documenti da dati ricevuti da DFGE in corso..."
        Panel23.Visible = True
        ' Lets the form repaint the progress panel before the parsing loop blocks the UI thread.
        My.Application.DoEvents()

        NDocI = 0
        linebuffer = ""
        pos0 = 0
        Dim alldata As Boolean = True
        dataCurr = ""
        Dim inum As Integer = 0
        Dim p1 As String = ""
        Dim p2 As String = ""
        shortDatoI = ""
        DocIni = False
        IniDocS = False
        DatoTrovato = False
        TempDati = Bufferdati

        docuIni = ""

        For y = 0 To 3
            va(y) = ""
        Next

        While alldata

            If TempDati.Length = 0 Then
                alldata = False
            Else

                ' A record counts only if it ends with CRLF. Any trailing text without CRLF is
                ' dropped by clearing TempDati, which ends the loop.
                pos0 = TempDati.IndexOf(Chr(13) + Chr(10))
                If pos0 = -1 Then
                    TempDati = ""
                    Continue While
                Else
                    linebuffer = TempDati.Substring(0, pos0)
                    ' The added separator makes Split return one extra empty element, so text plus
                    ' three fields gives five elements. For example, "VENDITA|3|12|1" becomes
                    ' VENDITA, 3, 12, 1 and an empty string.
                    linebuffer = linebuffer + "|"

                    v = linebuffer.Split("|")
                    'v dovrebbe contenere i 4 o 5 elementi: 1-	Voce;  2-	data; 3-	n scon; 4-	ora; 5-	totale
                    'Alcune righe possono contenere o meno l'elemento 4 ora; quindi devo fare una verifica prima di agire

                    Dim cf As Integer
                    ' When the text itself contains separators, all elements except the last four
                    ' are joined back into va(0) and the last four go to va(1) to va(4). For
                    ' example, "A|B|3|12|1" gives va(0) "A|B" and va(1) to va(3) as 3, 12, 1.
                    If v.Length > 5 Then
                        va(0) = ""
                        For cf = 0 To v.Length - 5
                            va(0) += IIf(cf = 0, "", "|") & v(cf)
                        Next
                        inum = 1
                        For cf = v.Length - 4 To v.Length - 1
                            va(inum) = v(cf)
                            inum = inum + 1
                        Next
                    Else
                        ' Records with fewer than five elements (fewer than three fields after the
                        ' text) are skipped, and TempDati moves past their CRLF.
                        If v.Length = 5 Then
                            va = v
                        Else
                            'non di interessa
                            TempDati = TempDati.Substring(pos0 + 2)
                            Continue While
                        End If
                    End If

                    'ho separato le componenti dei buffer e le posso utilizzare

                    p1 = va(1)

                    ' va(1) and va(2) must hold integer text, because Convert.ToInt32 throws a
                    ' FormatException otherwise.
                    NDocI = System.Convert.ToInt32(p1)
                    p2 = va(2)
                    ZnumFineI = System.Convert.ToInt32(p2)

                    TipoDocFineI = va(3)
                    docuIni = va(0)
                    ' The text width depends on the model name: 48 characters when it contains
                    ' HYDRA, RT30 or DCR, otherwise 32. PadRight only pads, so longer text is kept
                    ' whole.
                    If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Then
                        docuIni = docuIni.PadRight(48, " ")
                    Else
                        docuIni = docuIni.PadRight(32, " ")
                    End If

                    ' Opening a block stores the first record's numbers and type. NDocIFineF keeps
                    ' the first record's value even if later records in the block have a different
                    ' first field.
                    If IniDocS = False Then
                        'Devo aprire nel buffer il tag corretto
                        IniDocS = True
                        DocIni = False
                        dataCurr = p2
                        ZnumFineF = ZnumFineI
                        TipoDocFineF = TipoDocFineI
                        NDocIFineF = NDocI

                        ' Only types "1" and "4" get tags, and their field order differs: [S
                        ' second|first] versus [C first|second]. Records of other types are still
                        ' appended, but no list entry is made for them.
                        If TipoDocFineI = "1" Then
                            'SCONTRINI
                            BufferTAG += "[S " + ZnumFineI.ToString.Trim + "|" + NDocI.ToString.Trim + "]" + vbCrLf
                        Else
                            If TipoDocFineI = "4" Then
                                BufferTAG += "[C " + NDocI.ToString.Trim + "|" + ZnumFineI.ToString.Trim + "]" + vbCrLf
                            End If
                        End If

                        BufferTAG += docuIni + vbCrLf
                        TempDati = TempDati.Substring(pos0 + 2)
                    Else
                        ' The block goes on while the second field, compared as text, and the type
                        ' both match the opening record.
                        If dataCurr = p2 And TipoDocFineF = TipoDocFineI Then
                            'ho trovato un record il cui backup mi interessa
                            BufferTAG += docuIni + vbCrLf
                            TempDati = TempDati.Substring(pos0 + 2)
                        Else
                            ' A differing record closes the block, but TempDati is not advanced
                            ' here. The next pass therefore reads the same record again with
                            ' IniDocS False and opens a new block with it.
                            IniDocS = False
                            If TipoDocFineF = "1" Then
                                'Devo chiudere il tag di apertura se lo trovo in lista
                                BufferTAG += "[FINE S " + ZnumFineF.ToString.Trim + "|" + NDocIFineF.ToString.Trim + "]" + vbCrLf
                                ' The list text begins with the tag letter, and the same numbers
                                ' go to ListBox3 and ListBox4, because the selection handler
                                ' rebuilds the tags from these.
                                If RadioButton3.Checked = True Then
                                    shortDatoI = "Scontrino: " + ZnumFineF.ToString.Trim + " - DAY OPEN"
                                Else
                                    shortDatoI = "Scontrino: " + ZnumFineF.ToString.Trim + " - Chiusura " & NDocIFineF.ToString.Trim
                                End If
                                DatoTrovato = False
                                ' An entry that is already present is not added again. Two blocks
                                ' with the same numbers therefore share one list entry, and
                                ' DisplayDocu shows only the first of them.
                                If ListBox2.Items.Count > 0 Then
                                    For i = 0 To ListBox2.Items.Count - 1
                                        If ListBox2.Items.Item(i).ToString.Trim = shortDatoI Then
                                            DatoTrovato = True
                                            Exit For
                                        End If
                                    Next
                                End If

                                If DatoTrovato = False Then
                                    If RadioButton3.Checked = True Then
                                        ListBox2.Items.Add("Scontrino: " + ZnumFineF.ToString.Trim + " - DAY OPEN")
                                    Else
                                        ListBox2.Items.Add("Scontrino: " + ZnumFineF.ToString.Trim + " - Chiusura " & NDocIFineF.ToString.Trim)
                                    End If
                                    ' ListBox3 gets the second field and ListBox4 the first, at
                                    ' the same index as the ListBox2 entry. The three lists stay
                                    ' parallel only because they are filled together.
                                    ListBox3.Items.Add(ZnumFineF.ToString.Trim)
                                    ListBox4.Items.Add(NDocIFineF.ToString.Trim)
                                End If
                            Else
                                If TipoDocFineF = "4" Then
                                    'Devo chiudere la fattura
                                    BufferTAG += "[FINE C " + NDocIFineF.ToString.Trim + "|" + ZnumFineF.ToString.Trim + "]" + vbCrLf
                                    ' Example: a type 4 block opened with first field 7 and second
                                    ' field 20 gives "Chiusura Giornaliera: 7 - Documento: 20",
                                    ' ListBox3 "20", ListBox4 "7", and the tags [C 7|20] and [FINE
                                    ' C 7|20].
                                    shortDatoI = "Chiusura Giornaliera: " + NDocIFineF.ToString.Trim + " - Documento: " + ZnumFineF.ToString.Trim
                                    DatoTrovato = False
                                    If ListBox2.Items.Count > 0 Then
                                        For i = 0 To ListBox2.Items.Count - 1
                                            If ListBox2.Items.Item(i).ToString.Trim = shortDatoI Then
                                                DatoTrovato = True
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If DatoTrovato = False Then
                                        ListBox2.Items.Add("Chiusura Giornaliera: " + NDocIFineF.ToString.Trim + " - Documento: " + ZnumFineF.ToString.Trim)
                                        ListBox3.Items.Add(ZnumFineF.ToString.Trim)
                                        ListBox4.Items.Add(NDocIFineF.ToString.Trim)
                                    End If
                                End If
                            End If
                            ' Records that the latest block was closed; the opening branch sets
                            ' this back to False.
                            DocIni = True
                        End If
                    End If
                End If
            End If
        End While
        ' DocIni is False only while the last group is still open. If no line was usable,
        ' TipoDocFineI is still Nothing, neither branch runs and nothing is closed. This
        ' closing tag uses the NDocIFineF value saved when the group was opened, with the
        ' shared ZnumFineI.
        If DocIni = False Then
            If TipoDocFineI = "1" Then
                'SCONTRINI
                BufferTAG += "[FINE S " + ZnumFineI.ToString.Trim + "|" + NDocIFineF.ToString.Trim + "]" + vbCrLf
                If RadioButton3.Checked = True Then
                    shortDatoI = "Scontrino: " + ZnumFineI.ToString.Trim + " - DAY OPEN"
                Else
                    shortDatoI = "Scontrino: " + ZnumFineI.ToString.Trim + " - Chiusura " + NDocIFineF.ToString.Trim
                End If

                ' Uses the same duplicate check as inside the loop, so a final block that matches
                ' an earlier entry adds nothing.
                DatoTrovato = False
                If ListBox2.Items.Count > 0 Then
                    For i = 0 To ListBox2.Items.Count - 1
                        If ListBox2.Items.Item(i).ToString.Trim = shortDatoI Then
                            DatoTrovato = True
                            Exit For
                        End If
                    Next
                End If

                If DatoTrovato = False Then
                    If RadioButton3.Checked = True Then
                        ListBox2.Items.Add("Scontrino: " + ZnumFineI.ToString.Trim + " - DAY OPEN")
                    Else
                        ListBox2.Items.Add("Scontrino: " + ZnumFineI.ToString.Trim + " - Chiusura " + NDocIFineF.ToString.Trim)
                    End If
                    ListBox3.Items.Add(ZnumFineI.ToString.Trim)
                    ListBox4.Items.Add(NDocIFineF.ToString.Trim)
                End If
            Else
                If TipoDocFineI = "4" Then
                    'Devo chiudere la fattura
                    BufferTAG += "[FINE C " + NDocIFineF.ToString.Trim + "|" + ZnumFineI.ToString.Trim + "]" + vbCrLf
                    shortDatoI = "Chiusura Giornaliera: " + NDocIFineF.ToString.Trim + " - Documento: " + ZnumFineI.ToString.Trim
                    'cerco il nuovo dato nella lista e lo aggiungo se non esiste
                    DatoTrovato = False
                    If ListBox2.Items.Count > 0 Then
                        For i = 0 To ListBox2.Items.Count - 1
                            If ListBox2.Items.Item(i).ToString.Trim = shortDatoI Then
                                DatoTrovato = True
                                Exit For
                            End If
                        Next
                    End If

                    If DatoTrovato = False Then
                        ListBox2.Items.Add("Chiusura Giornaliera: " + NDocIFineF.ToString.Trim + " - Documento: " + ZnumFineI.ToString.Trim)
                        ListBox3.Items.Add(ZnumFineI.ToString.Trim)
                        ListBox4.Items.Add(NDocIFineF.ToString.Trim)
                    End If
                End If
            End If
        End If

        Me.Cursor = Cursors.Default

        Label222.Text = ""
        Panel23.Visible = False


        ' The all-documents entry is added only when there are at least two entries, and it has no
        ' partner in ListBox3 or ListBox4. It must stay last and be handled before any index
        ' lookup in those lists.
        If ListBox2.Items.Count > 1 Then
            ListBox2.Items.Add("TUTTI I DOCUMENTI")
        End If

        If ListBox2.Items.Count > 0 Then

            Dim db As String = ListBox2.Items.Item(0).ToString.Trim
            Dim strnum As String = ListBox3.Items.Item(0).ToString.Trim
            Dim strdata As String = ListBox4.Items.Item(0).ToString.Trim

            ' The first letter of the entry text, S or C, is the tag letter, and the numbers are
            ' placed in the same order as in the tags written above.
            Dim tipodoc1 As String = db.Substring(0, 1)
            Dim idocu1 As String = "[" + tipodoc1 + " "
            Dim idocufin1 As String = "[FINE " + tipodoc1 + " "

            If tipodoc1 = "C" Then
                idocu1 += strdata + "|" + strnum + "]"
                idocufin1 += strdata + "|" + strnum + "]"
            Else
                idocu1 += strnum + "|" + strdata + "]"
                idocufin1 += strnum + "|" + strdata + "]"
            End If

            ' While linit is True, ListBox2_SelectedIndexChanged returns at once, so setting the
            ' index here does not show the document twice.
            linit = True
            ListBox2.SelectedIndex = 0
            TextBox1.Text = strnum
            If RadioButton3.Checked = True Then
                TextBox2.Text = "DAY OPEN"
            Else
                TextBox2.Text = strdata
            End If

            ' The ComboBox1 index follows the tag letter: 0 for C and 1 for S.
            ComboBox1.SelectedIndex = -1
            If tipodoc1 = "C" Then
                ComboBox1.SelectedIndex = 0
            Else
                If tipodoc1 = "S" Then
                    ComboBox1.SelectedIndex = 1
                End If
            End If
            linit = False

            DisplayDocu(idocu1, idocufin1)
        End If
    End Sub

    ''' <summary>
    ''' Copies the text lines between tag cIni and tag cFin in BufferTAG into ListBox1, each
    ''' indented by nine spaces. Only the first occurrence of cIni is used, and the list stays empty
    ''' if cIni is not found.
    ''' </summary>
    Private Sub DisplayDocu(ByVal cIni As String, ByVal cFin As String)

        Me.Cursor = Cursors.WaitCursor

        ListBox1.Items.Clear()
        Dim TempDati As String = ""
        Dim ristr As String
        Dim pos1 As Integer = 0

        Dim linebuffer As String = ""
        Dim alldata As Boolean = True


        TempDati = BufferTAG
        'avanzo il pointer all'inizio della lettura del documento
        pos1 = InStr(1, TempDati, cIni)
        If pos1 > 0 Then
            ' InStr is 1-based, so Substring(pos1) starts one character after the match begins,
            ' just past its bracket. The CRLF search that follows then skips the rest of the tag
            ' line.
            TempDati = TempDati.Substring(pos1)


            pos1 = InStr(1, TempDati, Chr(13) + Chr(10))
            ' pos1 is the 1-based position of CR, so Substring(pos1 + 1) starts right after LF, at
            ' the first text line.
            TempDati = TempDati.Substring(pos1 + 1)

            ' The closing tag must follow the opening one; if InStr returns 0, Substring(0, -1)
            ' throws. Taking pos1 - 1 characters keeps everything before the closing tag,
            ' including the CRLF of the last text line.
            pos1 = InStr(1, TempDati, cFin)
            'prelevo solo il documento richiesto
            TempDati = TempDati.Substring(0, pos1 - 1)


            'ogni riga di dettaglio è separato da un
            'chr(13) chr(10)
            While alldata

                If TempDati.Length = 0 Then
                    alldata = False
                Else
                    pos1 = InStr(1, TempDati, Chr(13) + Chr(10))

                    ' Any text after the last CRLF is discarded and not shown.
                    If pos1 = 0 Then
                        'non trovato  buffer al massimo se esiste lo metto
                        'su lineabuffer altrimenti esto
                        TempDati = ""
                    Else
                        ' Each block line ends with vbCrLf as VediDocumentiNew writes it.
                        ' Substring(0, pos1 - 1) drops the CR, and Substring(pos1 + 1) resumes
                        ' after the LF.
                        linebuffer = TempDati.Substring(0, pos1 - 1)
                        TempDati = TempDati.Substring(pos1 + 1)

                        ristr = Space(9) + linebuffer
                        ListBox1.Items.Add(ristr)

                    End If

                End If
            End While

        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
        ' Only selections made while linit is False get past this check and show a document.
        If linit = True Then Exit Sub
        If ListBox2.SelectedIndex = -1 Then Exit Sub
        Dim a(5) As String
        Dim x As String
        Dim d2 As String
        Dim cini As String
        Dim cFin As String
        Dim tipodoccc As String

        x = ListBox2.Items.Item(ListBox2.SelectedIndex.ToString.Trim)

        ' The all-documents entry shows every record's text taken straight from Bufferdati, not
        ' one block from BufferTAG.
        If x = "TUTTI I DOCUMENTI" Then
            Me.Cursor = Cursors.WaitCursor
            Dim posit2 As Integer = 0
            Dim fin2 As Boolean = True
            Dim diu2 As Integer = 0
            Dim inum As Integer
            ListBox1.Items.Clear()

            If Bufferdati.Length > 0 Then
                d2 = Bufferdati
                While fin2 = True

                    If d2.Length = 0 Then
                        fin2 = False
                    Else

                        posit2 = InStr(1, d2, Chr(13) + Chr(10))

                        If posit2 = 0 Then
                            d2 = ""
                        Else
                            x = d2.Substring(0, posit2 - 1)
                            d2 = d2.Substring(posit2 + 1)
                            ' For old firmware, the first 24 characters are dropped and the text
                            ' up to the next separator is shown. Records with no separator after
                            ' that point are skipped.
                            If ModelloNewFW = False Then
                                x = x.Substring(24)
                                diu2 = x.IndexOf("|")
                                If diu2 > -1 Then
                                    x = x.Substring(0, diu2)
                                    ListBox1.Items.Add(Space(9) + x)
                                End If
                            Else
                                ' For new firmware, the same split rule as in VediDocumentiNew
                                ' applies, and the text is every element except the last four. Any
                                ' record that raises an exception inside the Try is skipped
                                ' without notice.
                                Try
                                    x = x + "|"
                                    Dim xx As String = x

                                    a = xx.Split("|")
                                    If a.Length > 5 Then
                                        x = ""
                                        For inum = 0 To a.Length - 5
                                            x += IIf(inum = 0, "", "|") & a(inum)
                                        Next

                                    Else
                                        If a.Length = 5 Then
                                            x = a(0)
                                        Else
                                            ' d2 has already moved past this record, so Continue
                                            ' While goes on to the next one.
                                            Continue While
                                        End If
                                    End If
                                    Dim tutti As String = x
                                    ListBox1.Items.Add(Space(9) + tutti)
                                Catch ex As Exception

                                End Try
                            End If

                        End If
                    End If
                End While
                ' The type and number fields are cleared under linit, because the combined view
                ' has no single document.
                linit = True
                ComboBox1.SelectedIndex = -1
                TextBox1.Text = ""
                TextBox2.Text = ""
                linit = False
                Me.Cursor = Cursors.Default
            End If
        Else
            Dim d1, d3 As String
            d1 = ListBox2.Items.Item(ListBox2.SelectedIndex).ToString.Trim
            ' The lookups in ListBox3 and ListBox4 depend on their entries being parallel to those
            ' of ListBox2.
            d2 = ListBox3.Items.Item(ListBox2.SelectedIndex).ToString.Trim
            d3 = ListBox4.Items.Item(ListBox2.SelectedIndex).ToString.Trim
            tipodoccc = d1.Substring(0, 1)
            cini = "[" + tipodoccc + " "
            cFin = "[FINE " + tipodoccc + " "
            If tipodoccc = "C" Then
                ' For type C, old firmware tags carry only the first field from ListBox4, such as
                ' [C 7]. New firmware uses [C 7|20], matching what VediDocumentiNew writes.
                If ModelloNewFW = False Then
                    'vecchio fw
                    cini = cini + d3 + "]"
                    cFin = cFin + d3 + "]"
                Else
                    cini = cini + d3 + "|" + d2 + "]"
                    cFin = cFin + d3 + "|" + d2 + "]"
                End If
            Else
                ' Every other letter uses [letter second|first], such as [S 12|3] for a type 1
                ' block whose second field is 12 and first field is 3.
                cini = cini + d2 + "|" + d3 + "]"
                cFin = cFin + d2 + "|" + d3 + "]"
            End If
            linit = True
            TextBox1.Text = d2
            If RadioButton3.Checked = True Then
                TextBox2.Text = "DAY OPEN"
            Else
                TextBox2.Text = d3
            End If
            ' The ComboBox1 index follows the letter: C gives 0, S 1, F 2, N 3 and A 4. Any other
            ' letter leaves it at -1.
            ComboBox1.SelectedIndex = -1
            If tipodoccc = "C" Then
                ComboBox1.SelectedIndex = 0
            Else
                If tipodoccc = "S" Then
                    ComboBox1.SelectedIndex = 1
                Else
                    If tipodoccc = "F" Then
                        ComboBox1.SelectedIndex = 2
                    Else
                        If tipodoccc = "N" Then
                            ComboBox1.SelectedIndex = 3
                        Else
                            If tipodoccc = "A" Then
                                ComboBox1.SelectedIndex = 4
                            End If
                        End If
                    End If
                End If
            End If
            linit = False
            DisplayDocu(cini, cFin)
        End If

    End Sub

End Class
