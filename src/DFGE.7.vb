' Turns the received text buffer Bufferdati into a list of documents and a tagged text buffer.
' VediDocumenti reads Bufferdati in five separate passes, one per document kind, keyed by record
' codes: 26|/28| (C), 23|/25| (S), 47|/48| (F), 49|/50| (N) and 59|/60| (A). For each document,
' the fourth pipe field of every line is appended to BufferTAG between a "[X ...]" line and a
' "[FINE X ...]" line. A label for each distinct document goes into ListBox2, with its number in
' ListBox3 and its closing number in ListBox4 at the same index. The first document is then
' selected: TextBox1, TextBox2 and ComboBox1 are set while linit is True, and DisplayDocu receives
' that document's marker pair.
Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Built from scratch on each run that has data: every document block is framed by a "[X ...]"
    ''' and "[FINE X ...]" line, and each line of the block contributes its fourth pipe field in
    ''' between.
    ''' </summary>
    Private BufferTAG As String

    ''' <summary>
    ''' Each pass restarts from the full Bufferdati and walks a working copy forward, one header
    ''' record at a time. A pass stops when it runs out of text, finds no further header, or finds a
    ''' header with no matching end record. Pass order C, S, F, N, A decides the order of the
    ''' ListBox2 entries, and so which document gets displayed first.
    ''' </summary>
    Private Sub VediDocumenti()
        Dim rifxt, rifreport, tagscontrino, tagscontrino2, disposizione As String
        Dim terminare As Boolean
        Dim stringadati, stringadati3, stringadatiBUP, BufferS, BufferR As String
        Dim i As Integer
        Dim proceed, proceed2 As Boolean
        ' The number fields are read with Convert.ToInt64 but stored in Integer, so a field
        ' outside the Integer range raises OverflowException on the implicit narrowing.
        ' Non-numeric text fails in Convert.ToInt64 itself, and nothing in this method catches
        ' either exception.
        Dim num1, numfattura, Cchiusura, numF, numA, numN As Integer

        Dim arr() As String
        ' ListBox2, ListBox3 and ListBox4 are filled as parallel lists, so all of them must start
        ' empty together for their indexes to stay aligned.
        ListBox2.Items.Clear()
        ListBox1.Items.Clear()
        ListBox3.Items.Clear()
        ListBox4.Items.Clear()
        ListBox5.Items.Clear()

        ' An empty buffer returns here, before BufferTAG is reset, so the previous BufferTAG
        ' content survives while the list boxes are already cleared.
        If Bufferdati.Length = 0 Then
            Exit Sub
        End If
        BufferTAG = ""

        Me.Cursor = Cursors.WaitCursor
        Label222.Text = "Elaborazione Documenti da dati ricevuti da DFGE in corso..."
        Panel23.Visible = True
        ' DoEvents lets the wait panel paint before the parsing loops block the UI thread.
        My.Application.DoEvents()

        terminare = True
        num1 = 0
        rifreport = ""
        stringadati = ""
        i = 0
        rifxt = ""
        proceed = True
        Cchiusura = 0
        proceed2 = False
        numfattura = 0
        numF = 0
        numN = 0
        stringadatiBUP = ""
        stringadati = Bufferdati
        While terminare = True
            If stringadati.Length = 0 Then
                terminare = False
                GoTo fineC
            End If
            ' InStr is 1-based and returns the position of the CR. Substring is 0-based, so num1 +
            ' 1 lands on the first character after the LF. For "AB" & vbCrLf & "26|...", InStr
            ' returns 3 and Substring(4) starts exactly at "26|".
            If Not stringadati.StartsWith("26|", StringComparison.Ordinal) Then
                num1 = InStr(1, stringadati, vbCrLf & "26|")
                ' When no further header exists, the loop is marked to end, but the rest of this
                ' iteration still runs on the current text.
                If num1 = 0 Then
                    terminare = False
                Else
                    stringadati = stringadati.Substring(num1 + 1)
                End If
            End If
            ' The first "28|" line after the header closes the document; everything from the
            ' header up to that line belongs to it.
            num1 = InStr(1, stringadati, vbCrLf & "28|")
            If num1 > 0 Then
                ' A length of num1 + 1 keeps everything through the LF that precedes "28|", so
                ' rifxt ends on a whole line.
                rifxt = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                num1 = InStr(1, stringadati, vbCrLf)
                ' The "28|" line is taken with its own CRLF, keeping rifxt a sequence of
                ' CRLF-terminated lines.
                rifreport = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                rifxt = rifxt & rifreport
                proceed = True
                ' The lines after the end record that start with "29|" or "27|" still belong to
                ' this document. A line with any other prefix is consumed and ends the scan. A
                ' "26|" line is left in stringadati, so the next outer iteration starts on it.
                ' Example: 28|, 29|, 27|, 26| attaches two lines and leaves 26| in place.
                While proceed = True
                    num1 = InStr(1, stringadati, vbCrLf)
                    If num1 = 0 Then
                        proceed = False
                        ' The jump lands on End While, which re-tests proceed (now False) and
                        ' leaves the loop.
                        GoTo fineC2
                    End If
                    rifreport = stringadati.Substring(0, num1 + 1)
                    If Not rifreport.StartsWith("26|", StringComparison.Ordinal) Then
                        stringadati = stringadati.Substring(num1 + 1)
                    End If
                    If rifreport.StartsWith("29|", StringComparison.Ordinal) Then
                        rifxt = rifxt & rifreport
                    ElseIf rifreport.StartsWith("27|", StringComparison.Ordinal) Then
                        rifxt = rifxt & rifreport
                    Else
                        proceed = False
                    End If
fineC2:         End While
                ' The first line of rifxt is the header. The length num1 - 1 drops its CRLF. After
                ' the split, field 1 is the document number, field 2 the closing number and field
                ' 3 the text. Field 3 needs at least four pipe-separated fields, or the index
                ' raises IndexOutOfRangeException.
                num1 = InStr(1, rifxt, vbCrLf)
                rifreport = rifxt.Substring(0, num1 - 1)
                rifxt = rifxt.Substring(num1 + 1)
                ' Split replaces this array outright, so its final length is the field count of
                ' the line, not eight.
                ReDim arr(7)
                For i = 0 To 7
                    arr(7) = ""
                Next
                arr = rifreport.Split("|")

                numfattura = Convert.ToInt64(arr(1))
                Cchiusura = Convert.ToInt64(arr(2))
                ' The C marker carries only the closing number, unlike the other four kinds, which
                ' use "number|closing". The selection code at the end rebuilds it in the same
                ' form.
                BufferTAG = BufferTAG & "[C " & Cchiusura.ToString.Trim & "]" & vbCrLf
                BufferTAG = BufferTAG & arr(3) & vbCrLf

                proceed = True
                ' Every remaining line of the block adds its fourth field, including the end
                ' record and any attached 27|/29| lines. Since rifxt holds only whole
                ' CRLF-terminated lines, it normally empties exactly after the last one.
                While proceed = True
                    If rifxt.Length = 0 Then
                        proceed = False
                        GoTo fineC3
                    End If
                    num1 = InStr(1, rifxt, vbCrLf)
                    If num1 = 0 Then
                        rifxt = ""
                        GoTo fineC3
                    End If
                    rifreport = rifxt.Substring(0, num1 - 1)
                    rifxt = rifxt.Substring(num1 + 1)
                    ReDim arr(7)
                    For i = 0 To 7
                        arr(7) = ""
                    Next
                    arr = rifreport.Split("|")
                    BufferTAG = BufferTAG & arr(3) & vbCrLf
fineC3:         End While
                BufferTAG = BufferTAG & "[FINE C " & Cchiusura.ToString.Trim & "]" & vbCrLf
                stringadatiBUP = "Chiusura Giornaliera: " & Cchiusura.ToString.Trim
                proceed2 = False
                ' Duplicates are detected by label text only. A repeated closing number adds no
                ' second list entry, but its block has still been appended to BufferTAG again.
                If ListBox2.Items.Count > 0 Then
                    For i = 0 To ListBox2.Items.Count - 1
                        If ListBox2.Items(i).ToString.Trim = stringadatiBUP Then
                            proceed2 = True
                            Exit For
                        End If
                    Next
                End If
                If proceed2 = False Then
                    ' The three adds happen together, so ListBox2, ListBox3 and ListBox4 stay
                    ' index-aligned.
                    ListBox2.Items.Add("Chiusura Giornaliera: " & Cchiusura.ToString.Trim)
                    ListBox3.Items.Add(numfattura.ToString.Trim)
                    ListBox4.Items.Add(Cchiusura.ToString.Trim)

                End If
            Else
                ' A header with no end record after it ends the pass; that trailing partial
                ' document is ignored.
                terminare = False
            End If
fineC: End While

        ' The S pass uses header 23| and end record 25|. Unlike the C pass, it attaches no extra
        ' lines after the end record, so the block ends at the 25| line.
        stringadati = Bufferdati
        terminare = True
        While terminare = True
            If stringadati.Length = 0 Then
                terminare = False
                GoTo fineS
            End If
            If Not stringadati.StartsWith("23|", StringComparison.Ordinal) Then
                num1 = InStr(1, stringadati, vbCrLf & "23|")
                If num1 = 0 Then
                    terminare = False
                Else
                    stringadati = stringadati.Substring(num1 + 1)
                End If
            End If
            num1 = InStr(1, stringadati, vbCrLf & "25|")
            If num1 > 0 Then
                rifxt = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                num1 = InStr(1, stringadati, vbCrLf)
                rifreport = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                rifxt = rifxt & rifreport
                num1 = InStr(1, rifxt, vbCrLf)
                rifreport = rifxt.Substring(0, num1 - 1)
                rifxt = rifxt.Substring(num1 + 1)
                ReDim arr(7)
                For i = 0 To 7
                    arr(7) = ""
                Next
                arr = rifreport.Split("|")

                Cchiusura = Convert.ToInt64(arr(2))
                numfattura = Convert.ToInt64(arr(1))
                ' The S marker is "[S number|closing]", for example "[S 15|3]" for document 15 in
                ' closing 3.
                BufferTAG = BufferTAG & "[S " & numfattura.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                BufferTAG = BufferTAG & arr(3) & vbCrLf
                proceed = True
                While proceed = True
                    If rifxt.Length = 0 Then
                        proceed = False
                        GoTo fineS3
                    End If
                    num1 = InStr(1, rifxt, vbCrLf)
                    If num1 = 0 Then
                        rifxt = ""
                        GoTo fineS3
                    End If
                    rifreport = rifxt.Substring(0, num1 - 1)
                    rifxt = rifxt.Substring(num1 + 1)
                    ReDim arr(7)
                    For i = 0 To 7
                        arr(7) = ""
                    Next
                    arr = rifreport.Split("|")

                    BufferTAG = BufferTAG & arr(3) & vbCrLf
fineS3:         End While
                BufferTAG = BufferTAG & "[FINE S " & numfattura.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf

                ' With RadioButton3 checked, the label omits the closing number. Two documents
                ' with the same number but different closings then yield the same label, and only
                ' the first is listed.
                If RadioButton3.Checked = True Then
                    stringadatiBUP = "Scontrino: " & numfattura.ToString.Trim & " - DAY OPEN"
                Else
                    stringadatiBUP = "Scontrino: " & numfattura.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim
                End If
                proceed2 = False
                If ListBox2.Items.Count > 0 Then
                    For i = 0 To ListBox2.Items.Count - 1
                        If ListBox2.Items(i).ToString.Trim = stringadatiBUP Then
                            proceed2 = True
                            Exit For
                        End If
                    Next
                End If
                If proceed2 = False Then
                    If RadioButton3.Checked = True Then
                        ListBox2.Items.Add("Scontrino: " & numfattura.ToString.Trim & " - DAY OPEN")
                    Else
                        ListBox2.Items.Add("Scontrino: " & numfattura.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim)
                    End If
                    ' ListBox4 keeps the real closing number even in DAY OPEN mode, so markers
                    ' rebuilt from it still match BufferTAG.
                    ListBox3.Items.Add(numfattura.ToString.Trim)
                    ListBox4.Items.Add(Cchiusura.ToString.Trim)

                End If
            Else
                terminare = False
            End If
fineS: End While


        ' The F pass uses header 47| and end record 48|, with the same block layout as the S pass.
        stringadati = Bufferdati
        terminare = True
        While terminare = True
            If stringadati.Length = 0 Then
                terminare = False
                GoTo fineF
            End If
            ' For text of three or more characters, this prefix test behaves like the StartsWith
            ' checks in the first two passes.
            If stringadati.Substring(0, 3) <> "47|" Then
                num1 = InStr(1, stringadati, vbCrLf & "47|")
                If num1 = 0 Then
                    terminare = False
                Else
                    stringadati = stringadati.Substring(num1 + 1)
                End If
            End If
            num1 = InStr(1, stringadati, vbCrLf & "48|")
            If num1 > 0 Then
                rifxt = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                num1 = InStr(1, stringadati, vbCrLf)
                rifreport = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                rifxt = rifxt & rifreport
                num1 = InStr(1, rifxt, vbCrLf)
                rifreport = rifxt.Substring(0, num1 - 1)
                rifxt = rifxt.Substring(num1 + 1)
                ReDim arr(7)
                For i = 0 To 7
                    arr(7) = ""
                Next
                arr = rifreport.Split("|")

                Cchiusura = Convert.ToInt64(arr(2))
                ' numF is kept separate from numfattura, but it plays the same role as the
                ' document number in the marker and the label.
                numF = Convert.ToInt64(arr(1))
                BufferTAG = BufferTAG & "[F " & numF.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                BufferTAG = BufferTAG & arr(3) & vbCrLf
                proceed = True
                While proceed = True
                    If rifxt.Length = 0 Then
                        proceed = False
                        GoTo fineF3
                    End If
                    num1 = InStr(1, rifxt, vbCrLf)
                    If num1 = 0 Then
                        rifxt = ""
                        GoTo fineF3
                    End If
                    rifreport = rifxt.Substring(0, num1 - 1)
                    rifxt = rifxt.Substring(num1 + 1)
                    ReDim arr(7)
                    For i = 0 To 7
                        arr(7) = ""
                    Next
                    arr = rifreport.Split("|")

                    BufferTAG = BufferTAG & arr(3) & vbCrLf
fineF3:         End While
                BufferTAG = BufferTAG & "[FINE F " & numF.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                If RadioButton3.Checked = True Then
                    stringadatiBUP = "Fattura: " & numF.ToString.Trim & " - DAY OPEN"
                Else
                    stringadatiBUP = "Fattura: " & numF.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim
                End If
                proceed2 = False
                If ListBox2.Items.Count > 0 Then
                    For i = 0 To ListBox2.Items.Count - 1
                        If ListBox2.Items(i).ToString.Trim = stringadatiBUP Then
                            proceed2 = True
                            Exit For
                        End If
                    Next
                End If
                If proceed2 = False Then
                    If RadioButton3.Checked = True Then
                        ListBox2.Items.Add("Fattura: " & numF.ToString.Trim & " - DAY OPEN")
                    Else
                        ListBox2.Items.Add("Fattura: " & numF.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim)
                    End If
                    ListBox3.Items.Add(numF.ToString.Trim)
                    ListBox4.Items.Add(Cchiusura.ToString.Trim)

                End If

            Else
                terminare = False
            End If
fineF: End While


        ' The N pass uses header 49| and end record 50|; its label begins "NC-Reso Merce".
        stringadati = Bufferdati
        terminare = True
        While terminare = True
            If stringadati.Length = 0 Then
                terminare = False
                GoTo fineN
            End If
            If stringadati.Substring(0, 3) <> "49|" Then
                num1 = InStr(1, stringadati, vbCrLf & "49|")
                If num1 = 0 Then
                    terminare = False
                Else
                    stringadati = stringadati.Substring(num1 + 1)
                End If
            End If
            num1 = InStr(1, stringadati, vbCrLf & "50|")
            If num1 > 0 Then
                rifxt = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                num1 = InStr(1, stringadati, vbCrLf)
                rifreport = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                rifxt = rifxt & rifreport
                num1 = InStr(1, rifxt, vbCrLf)
                rifreport = rifxt.Substring(0, num1 - 1)
                rifxt = rifxt.Substring(num1 + 1)
                ReDim arr(7)
                For i = 0 To 7
                    arr(7) = ""
                Next
                arr = rifreport.Split("|")

                Cchiusura = Convert.ToInt64(arr(2))
                numN = Convert.ToInt64(arr(1))
                BufferTAG = BufferTAG & "[N " & numN.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                BufferTAG = BufferTAG & arr(3) & vbCrLf
                proceed = True
                While proceed = True
                    If rifxt.Length = 0 Then
                        proceed = False
                        GoTo fineN3
                    End If
                    num1 = InStr(1, rifxt, vbCrLf)
                    If num1 = 0 Then
                        rifxt = ""
                        GoTo fineN3
                    End If
                    rifreport = rifxt.Substring(0, num1 - 1)
                    rifxt = rifxt.Substring(num1 + 1)
                    ReDim arr(7)
                    For i = 0 To 7
                        arr(7) = ""
                    Next
                    arr = rifreport.Split("|")

                    BufferTAG = BufferTAG & arr(3) & vbCrLf
fineN3:         End While
                BufferTAG = BufferTAG & "[FINE N " & numN.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                If RadioButton3.Checked = True Then
                    stringadatiBUP = "NC-Reso Merce: " & numN.ToString.Trim & " - DAY OPEN"
                Else
                    stringadatiBUP = "NC-Reso Merce: " & numN.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim
                End If
                proceed2 = False
                If ListBox2.Items.Count > 0 Then
                    For i = 0 To ListBox2.Items.Count - 1
                        If ListBox2.Items(i).ToString.Trim = stringadatiBUP Then
                            proceed2 = True
                            Exit For
                        End If
                    Next
                End If
                If proceed2 = False Then
                    If RadioButton3.Checked = True Then
                        ListBox2.Items.Add("NC-Reso Merce: " & numN.ToString.Trim & " - DAY OPEN")
                    Else
                        ListBox2.Items.Add("NC-Reso Merce: " & numN.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim)
                    End If
                    ListBox3.Items.Add(numN.ToString.Trim)
                    ListBox4.Items.Add(Cchiusura.ToString.Trim)

                End If

            Else
                terminare = False
            End If
fineN: End While


        ' The A pass uses header 59| and end record 60|; its label begins "Annullo".
        stringadati = Bufferdati
        terminare = True
        While terminare = True
            If stringadati.Length = 0 Then
                terminare = False
                GoTo fineA
            End If
            If stringadati.Substring(0, 3) <> "59|" Then
                num1 = InStr(1, stringadati, vbCrLf & "59|")
                If num1 = 0 Then
                    terminare = False
                Else
                    stringadati = stringadati.Substring(num1 + 1)
                End If
            End If
            num1 = InStr(1, stringadati, vbCrLf & "60|")
            If num1 > 0 Then
                rifxt = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                num1 = InStr(1, stringadati, vbCrLf)
                rifreport = stringadati.Substring(0, num1 + 1)
                stringadati = stringadati.Substring(num1 + 1)
                rifxt = rifxt & rifreport
                num1 = InStr(1, rifxt, vbCrLf)
                rifreport = rifxt.Substring(0, num1 - 1)
                rifxt = rifxt.Substring(num1 + 1)
                ReDim arr(7)
                For i = 0 To 7
                    arr(7) = ""
                Next
                arr = rifreport.Split("|")

                Cchiusura = Convert.ToInt64(arr(2))
                numA = Convert.ToInt64(arr(1))
                BufferTAG = BufferTAG & "[A " & numA.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                BufferTAG = BufferTAG & arr(3) & vbCrLf
                proceed = True
                While proceed = True
                    If rifxt.Length = 0 Then
                        proceed = False
                        GoTo fineA3
                    End If
                    num1 = InStr(1, rifxt, vbCrLf)
                    If num1 = 0 Then
                        rifxt = ""
                        GoTo fineA3
                    End If
                    rifreport = rifxt.Substring(0, num1 - 1)
                    rifxt = rifxt.Substring(num1 + 1)
                    ReDim arr(7)
                    For i = 0 To 7
                        arr(7) = ""
                    Next
                    arr = rifreport.Split("|")

                    BufferTAG = BufferTAG & arr(3) & vbCrLf
fineA3:         End While
                BufferTAG = BufferTAG & "[FINE A " & numA.ToString.Trim & "|" & Cchiusura.ToString.Trim & "]" & vbCrLf
                If RadioButton3.Checked = True Then
                    stringadatiBUP = "Annullo: " & numA.ToString.Trim & " - DAY OPEN"
                Else
                    stringadatiBUP = "Annullo: " & numA.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim
                End If
                proceed2 = False
                If ListBox2.Items.Count > 0 Then
                    For i = 0 To ListBox2.Items.Count - 1
                        If ListBox2.Items(i).ToString.Trim = stringadatiBUP Then
                            proceed2 = True
                            Exit For
                        End If
                    Next
                End If
                If proceed2 = False Then
                    If RadioButton3.Checked = True Then
                        ListBox2.Items.Add("Annullo: " & numA.ToString.Trim & " - DAY OPEN")
                    Else
                        ListBox2.Items.Add("Annullo: " & numA.ToString.Trim & " - Chiusura " & Cchiusura.ToString.Trim)
                    End If
                    ListBox3.Items.Add(numA.ToString.Trim)
                    ListBox4.Items.Add(Cchiusura.ToString.Trim)

                End If

            Else
                terminare = False
            End If
fineA: End While
        Me.Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        ' The catch-all entry is added only when at least two documents exist. It has no
        ' ListBox3/ListBox4 partner, so it is the one index where the parallel lists do not line
        ' up.
        If ListBox2.Items.Count > 1 Then
            ListBox2.Items.Add("TUTTI I DOCUMENTI")
        End If
        ' Item 0 comes from the earliest pass that found anything, so a C document is shown first
        ' whenever one exists, then S, F, N, A.
        If ListBox2.Items.Count > 0 Then
            BufferS = ListBox2.Items(0).ToString.Trim
            BufferR = ListBox3.Items(0).ToString.Trim
            disposizione = ListBox4.Items(0).ToString.Trim
            ' The first letter of each label equals its marker letter: "Chiusura"→C,
            ' "Scontrino"→S, "Fattura"→F, "NC-Reso Merce"→N, "Annullo"→A.
            stringadati3 = BufferS.Substring(0, 1)
            tagscontrino = "[" & stringadati3 & " "
            tagscontrino2 = "[FINE " & stringadati3 & " "
            ' Example: label "Fattura: 12 - Chiusura 5", ListBox3 "12", ListBox4 "5" gives "[F
            ' 12|5]" and "[FINE F 12|5]". A C entry with closing 5 gives "[C 5]".
            If stringadati3 = "C" Then
                tagscontrino = tagscontrino & disposizione & "]"
                tagscontrino2 = tagscontrino2 & disposizione & "]"
            Else
                tagscontrino = tagscontrino & BufferR & "|" & disposizione & "]"
                tagscontrino2 = tagscontrino2 & BufferR & "|" & disposizione & "]"
            End If

            ' Both selection changes below, on ListBox2 and ComboBox1, happen while linit is True.
            ' DisplayDocu runs only after it is set back to False.
            linit = True    'OK NON FA L'EVENTO
            ListBox2.SelectedIndex = 0
            TextBox1.Text = BufferR
            ' TextBox2 shows "DAY OPEN" in that mode, matching the label, even though the stored
            ' closing number is still used for the markers.
            If RadioButton3.Checked = True Then
                TextBox2.Text = "DAY OPEN"
            Else
                TextBox2.Text = disposizione
            End If

            ' The reset to -1 ensures a letter outside C/S/F/N/A leaves no stale selection.
            ' Indexes 0–4 follow the same C, S, F, N, A order as the passes.
            ComboBox1.SelectedIndex = -1
            If stringadati3 = "C" Then
                ComboBox1.SelectedIndex = 0
            ElseIf stringadati3 = "S" Then
                ComboBox1.SelectedIndex = 1
            ElseIf stringadati3 = "F" Then
                ComboBox1.SelectedIndex = 2
            ElseIf stringadati3 = "N" Then
                ComboBox1.SelectedIndex = 3
            ElseIf stringadati3 = "A" Then
                ComboBox1.SelectedIndex = 4
            End If
            linit = False   'OK INIZIA A FARE LE LETTURE

            ' The two markers passed are character-for-character the ones written into BufferTAG
            ' for the first listed document.
            DisplayDocu(tagscontrino, tagscontrino2)
        End If

    End Sub

End Class
