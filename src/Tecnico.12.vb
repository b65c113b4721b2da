' Sends one of nineteen sample receipts to a fiscal printer from the Tecnico form, after adapting
' the sample to how the printer's departments and payment types are configured. The click handler
' reads the tables aRepIVA, aRepTip, aRepNat, aPagamTipo, aPagamTipoDett and aPagamDesc without
' changing them. For each department or payment a sample needs, it first tests one preferred slot,
' then scans slots 0 to 19 for the first match. A match outside the preferred slot rewrites the
' matching ListBox1 row with the found number, while no match at all warns and stops before
' anything is sent. After a Yes confirmation, each ListBox1 row is sent in order over the link
' chosen by CommType and each reply is checked, with DisabilitaTastiDisplay, LockKey and Timer2
' set before the send and restored after it.
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs the whole sample-receipt flow in three phases: per-case configuration checks that may
    ''' rewrite ListBox1 rows, a Yes/No confirmation, then a row-by-row send with reply checking.
    ''' Every check failure exits before DisabilitaTastiDisplay, LockKey or Timer2 are touched, so
    ''' an early exit has nothing to restore. Once the send phase starts, the restore steps at the
    ''' end run whether the send finished or stopped at a failing row.
    ''' </summary>
    Private Sub Button21_Click(sender As Object, e As EventArgs) Handles Button21.Click
        'SCONTRINO SU STAMPANTE FISCALE
        Dim PostAct As String
        ' Shared counter: every configuration scan reuses it, and the send loop reuses it again as
        ' the ListBox1 row index.
        Dim i As Integer = 0
        Dim Trovato As Boolean = False
        ' Department number found by the latest department scan, kept as 1-based text. It carries
        ' over from block to block but is only read right after the scan of the same block has set
        ' it, because the row write is gated by RepAccompagnato.
        Dim RepN As String = ""
        ' Becomes True once any block has rewritten a ListBox1 row and never goes back to False;
        ' its only effect is to choose which confirmation text is shown.
        Dim Scrittura As Boolean = False
        Dim RispostaMsg As MsgBoxResult
        ' Per-block flag, reset at the start of every block: True when the preferred slot did not
        ' match and the 0 to 19 scan ran, which is the only case in which a block rewrites its
        ' ListBox1 rows.
        Dim RepAccompagnato As Boolean = False
        ' Payment number found by the latest payment scan, as 1-based text, used for payment rows
        ' the same way RepN is used for department rows.
        Dim PamN As String = ""
        ' Result of the transport call for the current row; False stops the send loop.
        Dim GoOn As Boolean
        ' Reply text read from RitornaCom after each row is sent; its first two characters decide
        ' whether the row succeeded.
        Dim rigaFin As String
        ' Trimmed text of the ListBox1 row being sent.
        Dim valorecom As String

        ' ItemScontrino picks one of nineteen samples. A value outside 1 to 19 matches no branch:
        ' no check runs, Scrittura stays False, the plain confirmation is shown and ListBox1 is
        ' sent exactly as it stands.
        If ItemScontrino = 1 Then
            'caso 1 Senza righe descrittive- CONTANTI-BANCOMAT (F2)

            '---------------
            'CEDUTO PRONTO
            '---------------
            RepAccompagnato = False
            ' Every block starts with Trovato False, so a match found by an earlier block can
            ' never let this block skip its own check.
            Trovato = False
            ' Preferred-slot test for the 22% department: index 3 must hold rate 22 with type 0.
            ' The Or makes a mismatch in either value trigger the scan; for example, rate 22 with
            ' type 1 in slot 3 still scans, and the scan then looks for another slot holding both
            ' 22 and 0.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) Then
                RepAccompagnato = True
                ' The first match from index 0 upward wins, so if slots 2 and 6 both hold 22% type
                ' 0, slot 2 is chosen. The loop reads indexes 0 to 19, so each configuration array
                ' must have at least 20 elements or an IndexOutOfRangeException is raised.
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        ' Converts the 0-based slot to the 1-based department number written into
                        ' the row: a match at index 5 gives the text 6.
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            ' No slot from 0 to 19 fits, so the sample cannot be printed. Exit Sub abandons the
            ' click before any confirmation or send, and rows rewritten by earlier blocks of this
            ' case stay changed in ListBox1.
            If Trovato = False Then
                ' The warning sound plays only when BloccaAudio is False. It is stopped right
                ' after the modal MsgBox closes, so it lasts only while the warning is on screen.
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            ' Row 1 is replaced only after a relocated department was found. The sample text is
            ' kept and the department number goes into the seventh slash-separated field, after 1
            ' and 50 and before the rate 22.
            If RepAccompagnato = True Then
                ' The doubled quotes put one quote character around A in the text that is sent.
                ListBox1.Items(1) = "3/S/Acconto Prodotto ""A""//1/50/" & RepN & "/22///0/"
                ' Marks that the sample now differs from its stored form, which switches the later
                ' confirmation to the longer warning text.
                Scrittura = True
            End If


            '---------------
            'PROD. ORD.
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Preferred-slot test for the 4% department: index 0 must hold rate 4 with type 0, and
            ' anything else starts the scan for the first slot with that pair.
            If (aRepIVA(0) <> 4 Or aRepTip(0) <> 0) Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            ' Same stop as the 22% check. When no slot has rate 4 with type 0, nothing is sent,
            ' and a row 1 rewritten just above stays in ListBox1.
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 2 carries 5 and 10 before the department number; it is the only sale row of
                ' this sample whose first number is not 1.
                ListBox1.Items(2) = "3/S/Prodotto ""B""//5/10/" & RepN & "/4///0/"
                Scrittura = True
            End If


            '---------------
            'PROD. ESENTE NI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' The N4 test is written the other way round from the 22% and 4% ones: rate 0, nature
            ' 4 and type 0 must all hold at index 7 to skip the scan, and failing any one of them
            ' runs it. The trailing = True does not change the result.
            If (aRepIVA(7) = 0 And aRepNat(7) = 4 And aRepTip(7) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    ' The scan needs the same three values as the preferred test, so a slot with
                    ' rate 0 but nature 2 is passed over.
                    If aRepIVA(i) = 0 And aRepNat(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N4.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 3 writes rate 0 followed by N4 in the next field, a field the 22% and 4%
                ' rows leave empty.
                ListBox1.Items(3) = "3/S/Prodotto ""C""//1/100/" & RepN & "/0/N4//0/"
                Scrittura = True
            End If


            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Payment slot 0 must have type PC, compared exactly and case-sensitively, and a
            ' description that contains CONTANTI once upper-cased, so a description such as
            ' Contanti Euro also matches. Row 4 is written by no block of case 1.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    ' The scan applies the same two-part test to slots 0 to 19 and keeps the first
                    ' hit.
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        ' Converts the 0-based payment slot to the 1-based number written into the
                        ' payment row: index 0 would give the text 1.
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            ' No cash payment is configured, so the click ends here and the sale rows rewritten
            ' above stay changed in ListBox1.
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Payment rows start with 5, put the payment number in the second field and the
                ' value in the third, here 100, with the type PC further on.
                ListBox1.Items(5) = "5/" & PamN & "/100////PC//"
                Scrittura = True
            End If

            '---------------
            'BANCOMAT
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Electronic payment check: slot 3 must have type PE and a description containing
            ' BANCOMAT in any letter case.
            If (aPagamTipo(3) = "PE" And aPagamDesc(3).ToUpper.Contains("BANCOMAT")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    ' Same test as the preferred slot, tried on each of slots 0 to 19 in turn
                    ' until the first hit.
                    If aPagamTipo(i) = "PE" And aPagamDesc(i).ToUpper.Contains("BANCOMAT") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Elettronico con descrizione BANCOMAT.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 6 gets value 80 with type PE.
                ListBox1.Items(6) = "5/" & PamN & "/80////PE//"
                Scrittura = True
            End If

            '---------------
            'ASSEGNI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Searching for ASSEGN rather than a whole word lets both ASSEGNI and ASSEGNO
            ' descriptions match. The type must still be PC, the same type the cash check
            ' requires.
            If (aPagamTipo(5) = "PC" And aPagamDesc(5).ToUpper.Contains("ASSEGN")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("ASSEGN") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            ' No cheque payment is configured; the click stops before any send, even though the
            ' cash and Bancomat checks passed.
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione ASSEGNI o ASSEGNO.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 7 closes the payment rows. Reading the two numbers of each sale row as
                ' quantity and price, the sale rows give 1×50 + 5×10 + 1×100 = 200, the same as
                ' the payment values 100 + 80 + 20.
                ListBox1.Items(7) = "5/" & PamN & "/20////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 2 Then
            'caso 2 Senza righe descrittive- verifona acconti su BUONO e prodotto
            '---------------
            'PROD. ORD.A
            '---------------
            'consigliata - forzata aliquota 22%
            RepAccompagnato = False
            Trovato = False
            ' Case 2 checks the same 22% slot as case 1, but on a relocation it writes two rows.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            ' Rows 1 and 2 both receive the RepN just found, so the row with B in its second field
            ' always uses the same department as row 1.
            If RepAccompagnato = True Then
                ListBox1.Items(1) = "3/S/Prodotto ""A""//1/100/" & RepN & "/22///0/"
                ListBox1.Items(2) = "3/B/Acconto//1/50/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. ORD.B
            '---------------
            'consigliata - forzata aliquota 4%, V = CV x CS, dove 
            'CV = quantità x prezzo dovuto = 1 x 10 = 10 euro
            'CS = costo prodotto = es. 15 euro
            'V = 15 x 10 = 150 euro
            RepAccompagnato = False
            Trovato = False
            ' 4% check for case 2. The found department goes to row 3 here, not row 2 as in case
            ' 1, because in this case row 2 is the one written with the B line.
            If (aRepIVA(0) <> 4 Or aRepTip(0) <> 0) Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 3 gets 1 and 10 before the department number, where case 1 used 5 and 10.
                ListBox1.Items(3) = "3/S/Prodotto ""B""//1/10/" & RepN & "/4///0/"
                Scrittura = True
            End If


            '---------------
            'PROD. ESENTE NI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Same three-way N4 test as in case 1; a relocation writes row 4.
            If (aRepIVA(7) = 0 And aRepNat(7) = 4 And aRepTip(7) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 0 And aRepNat(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N4.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(4) = "3/S/Prodotto ""C""//1/100/" & RepN & "/0/N4//0/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check for case 2; a relocation writes row 6 with value 100.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(6) = "5/" & PamN & "/100////PC//"
                Scrittura = True
            End If


            '---------------
            'BANCOMAT
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Bancomat check; a relocation writes row 7 with value 60. Row 5 is written by no
            ' block of this case, so it keeps whatever ListBox1 already holds.
            If (aPagamTipo(3) = "PE" And aPagamDesc(3).ToUpper.Contains("BANCOMAT")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PE" And aPagamDesc(i).ToUpper.Contains("BANCOMAT") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Elettronico con descrizione BANCOMAT.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(7) = "5/" & PamN & "/60////PE//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 3 Then
            'caso 3 Senza righe descrittive- verifona righe di totale e applicazione sconto
            '---------------
            'PROD. ORD.A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 3 starts with the N2 department: index 5 must hold rate 0, nature 2 and type 0
            ' together, otherwise the scan looks for that triple.
            If (aRepIVA(5) = 0 And aRepNat(5) = 2 And aRepTip(5) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 0 And aRepNat(i) = 2 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N2.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 writes value 22 at rate 0, with N2 in the nature field.
                ListBox1.Items(1) = "3/S/Acconto//1/22/" & RepN & "/0/N2//0/"
                Scrittura = True
            End If

            '---------------
            'PROD. ORD.A
            '---------------
            'consigliata - forzata aliquota 22%
            RepAccompagnato = False
            Trovato = False
            ' 22% check for case 3. Its relocation writes row 4, and row 3 is not written by any
            ' block of this case.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 4 uses value 122 for the 22% sale.
                ListBox1.Items(4) = "3/S/Bene A//1/122/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. ORD.B
            '---------------
            'consigliata - forzata aliquota 4%, V = CV x CS, dove 
            'CV = quantità x prezzo dovuto = 1 x 10 = 10 euro
            'CS = costo prodotto = es. 15 euro
            'V = 15 x 10 = 150 euro
            RepAccompagnato = False
            Trovato = False
            ' 4% check; the found department goes to row 5.
            If (aRepIVA(0) <> 4 Or aRepTip(0) <> 0) Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 5 gets 1 and 50 at rate 4 and type 0.
                ListBox1.Items(5) = "3/S/Bene B//1/50/" & RepN & "/4///0/"
                Scrittura = True
            End If


            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check for case 3; the payment number found here serves two rows.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            ' Rows 2 and 7 both take the same cash payment number: row 2 with value 0, placed
            ' among the sale rows, and row 7 with value 150.
            If RepAccompagnato = True Then
                ListBox1.Items(2) = "5/" & PamN & "/0////PC//"
                ListBox1.Items(7) = "5/" & PamN & "/150////PC//"
                Scrittura = True
            End If

            '---------------
            'SCONTO A PAGARE
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Here both the type SP and the description must equal the text exactly, with no
            ' ToUpper or Contains, so a lower-case or padded description fails and triggers the
            ' scan, which uses the same exact test.
            If (aPagamTipo(10) = "SP" And aPagamDesc(10) = "SCONTO A PAGARE") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "SP" And aPagamDesc(i) = "SCONTO A PAGARE" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Sconto a Pagare.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 6 puts value 22 on the SP payment and also writes SP in the field after the
                ' type. With row 7 at 150, the payment values 0 + 22 + 150 = 172 equal 122 + 50,
                ' the values of rows 4 and 5.
                ListBox1.Items(6) = "5/" & PamN & "/22////SP/SP/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 4 Then
            'caso 4 Buono monouso Pronto (motivo adeguamento per prodotto modificato = 160,65 euro)
            '---------------
            'PROD. ORD.A
            '---------------
            'consigliata - forzata aliquota 22%
            RepAccompagnato = False
            Trovato = False
            ' Case 4 writes the same 22% check with a trailing = True, which changes nothing.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' The value 160.65 is a literal in the string, so it is always sent with a dot as
                ' the decimal separator, whatever the regional settings of the PC.
                ListBox1.Items(1) = "3/S/Prodotto ""A""//1/160.65/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. ORD.B
            '---------------
            'consigliata - forzata aliquota 4%, V = CV x CS, dove 
            'CV = quantità x prezzo dovuto = 1 x 10 = 10 euro
            'CS = costo prodotto = es. 15 euro
            'V = 15 x 10 = 150 euro
            RepAccompagnato = False
            Trovato = False
            ' 4% check; a relocation writes row 3 with 5 and 10.
            If (aRepIVA(0) <> 4 Or aRepTip(0) <> 0) Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "3/S/Prodotto ""B""//5/10/" & RepN & "/4///0/"
                Scrittura = True
            End If


            '---------------
            'PROD. ESENTE NI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' N4 check; a relocation writes row 4.
            If (aRepIVA(7) = 0 And aRepNat(7) = 4 And aRepTip(7) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 0 And aRepNat(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N4.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(4) = "3/S/Prodotto ""C""//1/100/" & RepN & "/0/N4//0/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; a relocation puts value 200 on row 6.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(6) = "5/" & PamN & "/200////PC//"
                Scrittura = True
            End If


            '---------------
            'BANCOMAT
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Bancomat check; row 7 gets value 80.
            If (aPagamTipo(3) = "PE" And aPagamDesc(3).ToUpper.Contains("BANCOMAT")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PE" And aPagamDesc(i).ToUpper.Contains("BANCOMAT") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Elettronico con descrizione BANCOMAT.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(7) = "5/" & PamN & "/80////PE//"
                Scrittura = True
            End If

            '---------------
            'ASSEGNI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cheque check; row 8 gets value 10.
            If (aPagamTipo(5) = "PC" And aPagamDesc(5).ToUpper.Contains("ASSEGN")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("ASSEGN") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione ASSEGNI o ASSEGNO.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(8) = "5/" & PamN & "/10////PC//"
                Scrittura = True
            End If

            '---------------
            'NON RISCOSSO ALTRO
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' This payment is matched by type NR and by detail AL in aPagamTipoDett; unlike the
            ' cash or Bancomat checks, the description is not looked at.
            If (aPagamTipo(1) = "NR" And aPagamTipoDett(1) = "AL") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    ' The scan uses the same type and detail pair, so any slot with NR and AL
                    ' qualifies whatever its description says.
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "AL" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Non Riscosso ALTRO.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 9 repeats NR and AL at the end, after value 10. Rows 6 to 9 then add up to
                ' 200 + 80 + 10 + 10 = 300. Rows 2 and 5 are written by no block of this case.
                ListBox1.Items(9) = "5/" & PamN & "/10////NR/AL/"
                Scrittura = True
            End If


        ElseIf ItemScontrino = 5 Then
            'caso 5 acconto prodotto - - forzata aliquota 22% e PF = prodotto finito
            '---------------
            'PROD. FORS.A - SERVIZIO A
            '---------------
            'consigliata - forzata aliquota 22%
            RepAccompagnato = False
            Trovato = False
            ' Case 5 looks for a 22% department of type 1, preferred at index 13, not the type 0
            ' department at index 3 that cases 1 to 4 use.
            If (aRepIVA(13) <> 22 Or aRepTip(13) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    ' Only a slot with rate 22 and type 1 qualifies; a 22% slot of type 0 is
                    ' passed over.
                    If aRepIVA(i) = 22 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' All three service rows take the same RepN and end in 1, the type the scan
                ' searched for. Each row keeps its own numbers: 160.65, then 5 and 10, then 100.
                ListBox1.Items(1) = "3/S/Servizio ""A""//1/160.65/" & RepN & "/22///1/"
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/22///1/"
                ListBox1.Items(4) = "3/S/Servizio ""C""//1/100/" & RepN & "/22///1/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 6 gets value 200 on relocation.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(6) = "5/" & PamN & "/200////PC//"
                Scrittura = True
            End If

            '---------------
            'BANCOMAT
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Bancomat check; row 7 gets value 80.
            If (aPagamTipo(3) = "PE" And aPagamDesc(3).ToUpper.Contains("BANCOMAT")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PE" And aPagamDesc(i).ToUpper.Contains("BANCOMAT") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Elettronico con descrizione BANCOMAT.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(7) = "5/" & PamN & "/80////PE//"
                Scrittura = True
            End If

            '---------------
            'ASSEGNI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cheque check; row 8 gets value 10.
            If (aPagamTipo(5) = "PC" And aPagamDesc(5).ToUpper.Contains("ASSEGN")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("ASSEGN") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione ASSEGNI o ASSEGNO.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(8) = "5/" & PamN & "/10////PC//"
                Scrittura = True
            End If

            '*****${************
            'NON RISCOSSO SER.
            '***************
            RepAccompagnato = False
            Trovato = False
            ' Three conditions at index 13: type NR, detail SE and the description NON RISCOSSO
            ' SERVIZI after trimming spaces at both ends.
            If (aPagamTipo(13) = "NR" And aPagamTipoDett(13) = "SE" And aPagamDesc(13).Trim = "NON RISCOSSO SERVIZI") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    ' The scan compares the description without Trim, so a slot matches only if it
                    ' holds exactly that text.
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "SE" And aPagamDesc(i) = "NON RISCOSSO SERVIZI" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Non Riscosso SERVIZI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 9 gets value 10, with NR and SE at the end.
                ListBox1.Items(9) = "5/" & PamN & "/10////NR/SE/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 6 Then
            'caso 6 acconto prodotto - forzata aliqita 22% e PF = prodotto finito
            '---------------
            'PROD. FORS.A 
            '---------------
            'consigliata - forzata aliquota 22%
            RepAccompagnato = False
            Trovato = False
            ' Case 6: 22% type 0 check at index 3, as in case 4.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 uses 160.65, as in cases 4 and 5.
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.65/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. ORD.B
            '---------------
            'consigliata - forzata aliquota 4%, V = CV x CS, dove 
            'CV = quantità x prezzo dovuto = 1 x 10 = 10 euro
            'CS = costo prodotto = es. 15 euro
            'V = 15 x 10 = 150 euro
            RepAccompagnato = False
            Trovato = False
            ' The 4% department must be type 1 here, preferred at index 10, where cases 1 to 4
            ' look for type 0 at index 0.
            If (aRepIVA(10) <> 4 Or aRepTip(10) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 3 ends in 1, the type just searched for.
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/4///1/"
                Scrittura = True
            End If

            '---------------
            'PROD. ESENTE NI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' N4 check as in case 1; a relocation writes row 4.
            If (aRepIVA(7) = 0 And aRepNat(7) = 4 And aRepTip(7) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 0 And aRepNat(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N4.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 4 at 100 with rate 0 and N4, ending in type 0.
                ListBox1.Items(4) = "3/S/Bene ""C""//1/100/" & RepN & "/0/N4//0/"
                Scrittura = True
            End If

            '*****${************
            'NON RISCOSSO FAT.
            '***************
            RepAccompagnato = False
            Trovato = False
            ' Preferred payment index 15 needs type NR and detail SF; the description is not
            ' tested.
            If (aPagamTipo(15) = "NR" And aPagamTipoDett(15) = "SF") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    ' Scan for any slot with type NR and detail SF, first hit wins.
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "SF" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Non Riscosso FATTURE.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' The whole 300 goes on this NR/SF line at item 6. Case 6 writes no cash line.
                ListBox1.Items(6) = "5/" & PamN & "/300////NR/SF/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 7 Then
            'caso 7 Buono Monouso VIVI (motivo adeguamento per prodotto modificato = 160,65 euro)
            'prod. reinseriti in ordine invertito
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 7: 22% check at index 3.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' The single RepN found here is written into three rows: row 1 at 160.65, and rows
                ' 4 and 5 at 100, with G in the second field of row 5. Rows 4 and 5 therefore
                ' always share the department of row 1.
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.65/" & RepN & "/22///0/"
                ListBox1.Items(4) = "3/S/Prodotto ""C""//1/100/" & RepN & "/22///0/"
                ListBox1.Items(5) = "3/G/Omaggio ""C""//1/100/" & RepN & "/22///0/"
                Scrittura = True
            End If
            '---------------
            'PROD. VIVI B
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' 4% type 1 check preferred at index 10; a relocation writes row 3.
            If (aRepIVA(10) <> 4 Or aRepTip(10) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/4///1/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check. Case 7 has only this payment, written to row 7 with value 200; rows 2
            ' and 6 are written by no block of this case.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(7) = "5/" & PamN & "/200////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 8 Then
            'caso 8 Buono Monouso VIVI Acconto 300 euro
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 8: 22% check at index 3.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 uses 160.69, the same value case 10 uses.
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.69/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. VIVI B
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' 4% type 1 check; the same RepN goes into rows 3 and 4.
            If (aRepIVA(10) <> 4 Or aRepTip(10) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Rows 3 and 4 share the 4% department, so the C service row sits at rate 4 here,
                ' where case 5 puts it at 22.
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/4///1/"
                ListBox1.Items(4) = "3/S/Servizio ""C""//1/100/" & RepN & "/4///1/"
                Scrittura = True
            End If
            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 6 gets value 300 on relocation.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(6) = "5/" & PamN & "/300////PC//"
                Scrittura = True
            End If

            '---------------
            'SCONTO A PAGARE
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Exact SP check, as in case 3.
            If (aPagamTipo(10) = "SP" And aPagamDesc(10) = "SCONTO A PAGARE") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "SP" And aPagamDesc(i) = "SCONTO A PAGARE" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Sconto a Pagare.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 7 puts 0.00 on the SP payment, written with two decimals, where case 3 uses
                ' 22.
                ListBox1.Items(7) = "5/" & PamN & "/0.00////SP/SP/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 9 Then
            'caso 9 Buono Monouso VIVI lasciano 1 cent (motivo adeguamento per prodotto modificato = 1606,65 euro)
            'prod. reinseriti in ordine invertito
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 9: 22% check at index 3.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 uses 160.67.
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.67/" & RepN & "/22///0/"
                Scrittura = True
            End If
            '---------------
            'PROD. VIVI B
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' 4% type 1 check; rows 3 and 4 share the department found.
            If (aRepIVA(10) <> 4 Or aRepTip(10) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/4///1/"
                ListBox1.Items(4) = "3/S/Servizio ""C""//1/100/" & RepN & "/4///1/"
                Scrittura = True
            End If
            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; this is the only payment row of case 9.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 6 gets value 0.
                ListBox1.Items(6) = "5/" & PamN & "/0////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 10 Then
            'caso 10 come caso 9 con prodotto a 160,69 euro
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 10 repeats case 9 block by block; only the value in row 1 differs.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' 160.69 here, against 160.67 in case 9.
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.69/" & RepN & "/22///0/"
                Scrittura = True
            End If
            '---------------
            'PROD. VIVI B
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Same 4% type 1 check as case 9, writing rows 3 and 4.
            If (aRepIVA(10) <> 4 Or aRepTip(10) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/4///1/"
                ListBox1.Items(4) = "3/S/Servizio ""C""//1/100/" & RepN & "/4///1/"
                Scrittura = True
            End If
            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check with row 6 at value 0, as in case 9.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(6) = "5/" & PamN & "/0////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 11 Then
            'caso 11 Buono Monouso VIVI
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 11 has one sale row and one payment row.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 at 122, rate 22, type 0.
                ListBox1.Items(1) = "3/S/Buono Monouso ""A""//1/122/" & RepN & "/22///0/"
                Scrittura = True
            End If
            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; the row written here is row 3, not row 6 as in most cases.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Value 122 on row 3 equals the 122 of row 1.
                ListBox1.Items(3) = "5/" & PamN & "/122////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 12 Then
            'caso 12 Buono MultiUso VIVI e Prodotto 
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 12: 22% check at index 3.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Rows 1 and 2 carry the same numbers, 1 and 122, and the same department; only
                ' the second field differs, S against M.
                ListBox1.Items(1) = "3/S/Prodotto ""A""//1/122/" & RepN & "/22///0/"
                ListBox1.Items(2) = "3/M/Prodotto ""A""//1/122/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 4 gets value 0.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(4) = "5/" & PamN & "/0////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 13 Then
            'caso 13 Buono Multiuso VIVI iva 0% Natura N2 Orig acc. Beni
            '---------------
            'PROD. VIVI Esente N2
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 13 uses the N2 department, preferred at index 5, as in case 3.
            If (aRepIVA(5) = 0 And aRepNat(5) = 2 And aRepTip(5) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 0 And aRepNat(i) = 2 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N2.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 at 122 with rate 0 and N2.
                ListBox1.Items(1) = "3/S/Buono Multi ""A""//1/122/" & RepN & "/0/N2//0/"
                Scrittura = True
            End If
            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 3 gets value 0.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "5/" & PamN & "/0////PC//"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 14 Then
            'caso  14 Buono MultiUso VIVI e scontrino 122 euro
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 14: 22% check; row 1 at 122.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(1) = "3/S/Bene ""A""//1/122/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '*****${************
            'NON RISCOSSO BUONO SCONTO
            '***************
            RepAccompagnato = False
            Trovato = False
            ' Preferred index 11 needs type SP and a description containing BUONO MULTIUSO in any
            ' letter case, unlike the SCONTO A PAGARE test, which demands the exact description.
            If (aPagamTipo(11) = "SP" And aPagamDesc(11).ToUpper.Contains("BUONO MULTIUSO")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "SP" And aPagamDesc(i).ToUpper.Contains("BUONO MULTIUSO") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Sconto a Pagare per Buono Multiuso.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 3 puts value 0 with SP and BM after it.
                ListBox1.Items(3) = "5/" & PamN & "/0////SP/BM/"
                Scrittura = True
            End If
        ElseIf ItemScontrino = 15 Then
            'caso 15 Buono Celiachia 122 euro
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 15: 22% check; row 1 at 122.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(1) = "3/S/Bene ""A""//1/122/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '*****${************
            'NON RISCOSSO BUONO SCONTO
            '***************
            RepAccompagnato = False
            Trovato = False
            ' Preferred index 12 needs type NR and detail TKC; the description is not tested.
            If (aPagamTipo(12) = "NR" And aPagamTipoDett(12) = "TKC") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "TKC" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Sconto a Pagare per Buono Celiachia.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 3 gets value 0 with NR and TKC.
                ListBox1.Items(3) = "5/" & PamN & "/0////NR/TKC/"
                Scrittura = True
            End If
        ElseIf ItemScontrino = 16 Then
            'caso 16 - uguale al 117 di demo e 23 di test: 150 euro - come 17 e prodotto variato: 160.65 e CONTANTI variato D200
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 16: 22% check; row 1 at 160.65.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.65/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. VIVI B
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' 4% type 1 check at index 10; rows 3 and 4 share the department found.
            If (aRepIVA(10) <> 4 Or aRepTip(10) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "3/S/Servizio ""B""//5/10/" & RepN & "/4///1/"
                ListBox1.Items(4) = "3/S/Servizio ""C""//1/100/" & RepN & "/4///1/"
                Scrittura = True
            End If
            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 6 at 200.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(6) = "5/" & PamN & "/200////PC//"
                Scrittura = True
            End If

            '---------------
            'BANCOMAT
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Bancomat check; row 7 at 80.
            If (aPagamTipo(3) = "PE" And aPagamDesc(3).ToUpper.Contains("BANCOMAT")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PE" And aPagamDesc(i).ToUpper.Contains("BANCOMAT") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Elettronico con descrizione BANCOMAT.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(7) = "5/" & PamN & "/80////PE//"
                Scrittura = True
            End If

            '---------------
            'ASSEGNI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cheque check; row 8 at 10.
            If (aPagamTipo(5) = "PC" And aPagamDesc(5).ToUpper.Contains("ASSEGN")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("ASSEGN") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione ASSEGNI o ASSEGNO.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(8) = "5/" & PamN & "/10////PC//"
                Scrittura = True
            End If

            '---------------
            'TICKET
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Preferred index 2 needs type NR and detail TKT; the description is not tested.
            If (aPagamTipo(2) = "NR" And aPagamTipoDett(2) = "TKT") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "TKT" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Non Riscosso Buono Pasto (TICKET).", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 9 gets value 10. Rows 6 to 9 then carry 200 + 80 + 10 + 10 = 300, the same
                ' total as in case 4.
                ListBox1.Items(9) = "5/" & PamN & "/10////NR/TKT/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 17 Then
            'caso 17 - uguale a 16 con aggiunta riga 5/NR SS
            '---------------
            'PROD. VIVI A
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 17: 22% check; row 1 at 160.65.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(1) = "3/S/Bene ""A""//1/160.65/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'PROD. VIVI B
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 17 goes back to the type 0 4% department at index 0, where case 16 uses type 1
            ' at index 10; row 3 ends in 0 to match.
            If (aRepIVA(0) <> 4 Or aRepTip(0) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 4%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "3/S/Bene ""B""//5/10/" & RepN & "/4///0/"
                Scrittura = True
            End If


            '---------------
            'PROD. ESENTE NI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' N4 check; a relocation writes row 4.
            If (aRepIVA(7) = 0 And aRepNat(7) = 4 And aRepTip(7) = 0) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 0 And aRepNat(i) = 4 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 0% e Natura Esenzione N4.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(4) = "3/S/Bene ""C""//1/100/" & RepN & "/0/N4//0/"
                Scrittura = True
            End If

            '*****${************
            'NON RISCOSSO DCR a SSN
            '***************
            RepAccompagnato = False
            Trovato = False
            ' Preferred index 16 needs type NR and detail SS; the description is not tested.
            If (aPagamTipo(16) = "NR" And aPagamTipoDett(16) = "SS") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "SS" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Non Riscosso DCR a SSN.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 6 gets value 300 with NR and SS; no other payment row is written in this
                ' case.
                ListBox1.Items(6) = "5/" & PamN & "/300////NR/SS/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 18 Then
            'caso 18 - uguale al 115 di demo e al 21 di test: 122 euro - come test 22
            '---------------
            'PROD. PRON.
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 18: 22% check; row 1 at 122.
            If (aRepIVA(3) <> 22 Or aRepTip(3) <> 0) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 0 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(1) = "3/S/Prodotto ""A""//1/122/" & RepN & "/22///0/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 3 at 100.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(3) = "5/" & PamN & "/100////PC//"
                Scrittura = True
            End If

            '---------------
            'SCONTO A PAGARE
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Exact SP check, as in cases 3 and 8.
            If (aPagamTipo(10) = "SP" And aPagamDesc(10) = "SCONTO A PAGARE") = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "SP" And aPagamDesc(i) = "SCONTO A PAGARE" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Sconto a Pagare.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 4 at 22, so the payment values 100 + 22 equal the 122 of row 1.
                ListBox1.Items(4) = "5/" & PamN & "/22////SP/SP/"
                Scrittura = True
            End If

        ElseIf ItemScontrino = 19 Then
            'caso 19 - acconto 50 euro servizio - come test 24
            '---------------
            'SERV PRON
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Case 19: 22% type 1 check at index 13, as in case 5.
            If (aRepIVA(13) <> 22 Or aRepTip(13) <> 1) = True Then
                RepAccompagnato = True
                For i = 0 To 19
                    If aRepIVA(i) = 22 And aRepTip(i) = 1 Then
                        RepN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            Else : Trovato = True
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Reparto è configurato ad Aliquota IVA 22%.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 1 at 160.65, ending in type 1.
                ListBox1.Items(1) = "3/S/Servizio ""A""//1/160.65/" & RepN & "/22///1/"
                Scrittura = True
            End If

            '---------------
            'CONTANTI
            '---------------
            RepAccompagnato = False
            Trovato = False
            ' Cash check; row 4 at 50.
            If (aPagamTipo(0) = "PC" And aPagamDesc(0).ToUpper.Contains("CONTANTI")) = True Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "PC" And aPagamDesc(i).ToUpper.Contains("CONTANTI") Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Pagamento Contanti con descrizione CONTANTI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ListBox1.Items(4) = "5/" & PamN & "/50////PC//"
                Scrittura = True
            End If

            '*****${************
            'NON RISCOSSO SER.
            '***************
            RepAccompagnato = False
            Trovato = False
            ' Same three conditions as in case 5, but the description here is compared without
            ' Trim, as in the scan; the grouping parentheses do not change the result.
            If (aPagamTipo(13) = "NR" And aPagamTipoDett(13) = "SE") And aPagamDesc(13) = "NON RISCOSSO SERVIZI" Then
                Trovato = True
            Else
                RepAccompagnato = True
                For i = 0 To 19
                    If aPagamTipo(i) = "NR" And aPagamTipoDett(i) = "SE" And aPagamDesc(i) = "NON RISCOSSO SERVIZI" Then
                        PamN = (i + 1).ToString.Trim 'formatta intero a stringa senza spazi
                        Trovato = True
                        Exit For
                    End If
                Next
            End If
            If Trovato = False Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile stampare lo Scontrino di esempio! Nessun Pagamento è configurato come Non Riscosso SERVIZI.", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit Sub
            End If
            If RepAccompagnato = True Then
                ' Row 5 at 100 with NR and SE.
                ListBox1.Items(5) = "5/" & PamN & "/100////NR/SE/"
                Scrittura = True
            End If
        End If


        ' When BloccaAudio is False, the confirmation sound starts before the question and is
        ' stopped after the answer.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        'presenta msg personalizzato se ci sono dei fix geo step 2
        If Scrittura = True Then
            ' Shown when Scrittura is True, so the user learns that rows were changed to fit the
            ' printer before agreeing to send.
            RispostaMsg = MsgBox("ATTENZIONE!! E'stato necessario adeguare lo Scontrino modificando la selezione dei Reparti o Pagamenti per la diversa configurazione degli stessi nella stampante rispetto all'esempio di stampa! Si conferma l'invio alla stampante dello Scontrino di esempio?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        Else
            ' Plain confirmation when every preferred slot matched or ItemScontrino had no branch.
            ' In both texts DefaultButton2 makes No the default button, so pressing Enter cancels.
            RispostaMsg = MsgBox("ATTENZIONE!! Si conferma l'invio alla stampante dello Scontrino di esempio?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        End If

        If Not BloccaAudio Then My.Computer.Audio.Stop()
        ' No ends the click here, with nothing sent and nothing locked; rewritten rows remain in
        ' ListBox1.
        If RispostaMsg = MsgBoxResult.No Then
            Exit Sub
        End If

        ' From here the form is locked for the send: the display keys are disabled, Timer2 is
        ' stopped so it raises no Tick between rows, and LockKey is set.
        DisabilitaTastiDisplay()
        Timer2.Enabled = False
        LockKey = True

        ' An empty ListBox1 sends nothing and goes straight to the restore steps.
        If ListBox1.Items.Count > 0 Then
            valorecom = ""
            ' GoOn starts False, so a CommType outside 1 to 4 leaves it False on the first row and
            ' the send stops with the failure message.
            GoOn = False
            ' Rows go out in ListBox1 order, index 0 first, with one transport call and one reply
            ' check per row; the first failing row stops the loop and no later row is sent.
            For i = 0 To ListBox1.Items.Count - 1
                valorecom = ListBox1.Items(i).ToString.Trim
                ' CommType picks the link: 1 calls InviaUnoRS232, 2 InviaUnoUDP, 3 InviaUnoTCP and
                ' 4 InviaUnoTCP_DCR, each given the trimmed row text.
                If CommType = 1 Then
                    GoOn = InviaUnoRS232(valorecom)
                ElseIf CommType = 2 Then
                    GoOn = InviaUnoUDP(valorecom)
                ElseIf CommType = 3 Then
                    GoOn = InviaUnoTCP(valorecom)
                ElseIf CommType = 4 Then
                    GoOn = InviaUnoTCP_DCR(valorecom)
                End If
                ' A failed transport call resets the cursor, warns and leaves the loop; the
                ' restore steps after the loop still run.
                If GoOn = False Then
                    Me.Cursor = Cursors.Default
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Stampa Scontrino di esempio non riuscita! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Exit For
                End If

                ' The reply is taken from RitornaCom right after the call, and an empty reply is
                ' handled like a failed call.
                rigaFin = RitornaCom
                If rigaFin.Length = 0 Then
                    Me.Cursor = Cursors.Default
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Stampa Scontrino di esempio non riuscita! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Exit For
                End If
                ' The first two characters are the result code; Substring(0, 2) requires a reply
                ' at least two characters long.
                PostAct = rigaFin.Substring(0, 2)
                ' Any code other than 00 is an error. The code is passed to DammiPostaction, and
                ' the message then shows MsgCodice and MsgDescrizione as they stand after that
                ' call.
                If Not PostAct = "00" Then
                    'c'è un errore
                    DammiPostaction(PostAct)
                    Me.Cursor = Cursors.Default
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Stampa Scontrino di esempio non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Exit For
                End If
            Next
        End If

        ' Restore runs after a complete send or any Exit For: LockKey is cleared, the keys are
        ' re-enabled, and Timer2 restarts with a 200 ms interval.
        LockKey = False
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

End Class
