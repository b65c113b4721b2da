' Handles one button press on the form by turning the entered data into slash-separated commands
' for the RT printer and sending them one at a time over RS232, UDP or TCP, as Module1.CommType
' selects. When TastoSeloECR is 2 the commands cancel a document and the header starts with
' "+/1/". Any other value registers a goods return, with a header starting "-/". Each path
' validates the fields, asks for confirmation, fills the Comm slots in order and sends them,
' resending a command on busy or recoverable answers. LockKey blocks a second press, and Timer2
' stays off while sending; both are restored on every normal exit once sending has started.
Imports System.Data.OleDb
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Security.Permissions
Imports System.Drawing.Printing

Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every failed validation plays a warning, shows a message, focuses the field at fault and
    ''' exits before LockKey, Timer2 or the cursor are changed, so those exits have nothing to
    ''' restore.
    ''' </summary>
    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click
        ' The click sound plays on every press, even when LockKey makes the press do nothing.
        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\click.wav") : End If

        ' LockKey is set to True just before the first command is sent and back to False on each
        ' normal exit after that, so a press during sending falls into this empty branch.
        If LockKey = True Then
        Else

            ' Matricola ends up as either this printer's own serial (Module1.Matricola) or an
            ' 11-character serial typed in TextBox6. Comparing the two decides the header layout
            ' and which extra commands are built.
            Dim Matricola As String = ""
            Dim CodLotteria As String = ""

            ' Tipo is filled only for POS, VR or ND documents and goes into the header in place of
            ' the document references.
            Dim Tipo As String = ""
            Dim DataCalendario As String = ""
            Dim DataDocumento As String = ""
            Dim NumeroDocumento As String = ""
            ' TotNumerario is an Integer but is filled from Convert.ToInt64, so a document number
            ' above Integer.MaxValue throws on the implicit narrowing. Nothing in the handler
            ' catches that exception.
            Dim TotNumerario As Integer = 0
            Dim NumeroChiusura As String = ""
            Dim NumChiusura As Integer = 0

            Dim PrezzoPagIVA0 As String = ""
            Dim PrezzoPagIVA4 As String = ""
            Dim PrezzoPagIVA5 As String = ""
            Dim PrezzoPagIVA10 As String = ""
            Dim PrezzoPagIVA22 As String = ""
            ' The Preziva values are the parsed amounts used for the zero checks and for TotSPV.
            ' The PrezzoPagIVA strings keep the typed text, which is copied into the printer
            ' commands after the comma is turned into a dot.
            Dim Preziva0 As Double = 0
            Dim Preziva4 As Double = 0
            Dim Preziva5 As Double = 0
            Dim Preziva10 As Double = 0
            Dim Preziva22 As Double = 0
            Dim NaturaIVA0 As String = ""
            Dim RepartoIVA0 As String = ""
            Dim RepartoIVA4 As String = ""
            Dim RepartoIVA5 As String = ""
            Dim RepartoIVA10 As String = ""
            Dim RepartoIVA22 As String = ""
            ' Nine slots. Slot 0 always holds the opening header, and the following commands fill
            ' slots from NumCom = 1 upward; the send loop skips slots left empty.
            Dim Comm(8) As String
            Dim j As Integer = 0
            ' NumCom is the next free slot after the header. Each optional command advances it,
            ' except the closing payment, which is written last without advancing.
            Dim NumCom As Integer = 1
            Dim Punto As Integer = 0
            Dim Invio As String = ""
            Dim Ritorno As String = ""
            Dim Ok As Boolean = False
            ' OperazioneRisConferma holds the answer to the initial confirmation. OperazioneRis
            ' holds the answer to the later offer to cancel a document that is left open after an
            ' error.
            Dim OperazioneRisConferma As MsgBoxResult
            Dim OperazioneRis As MsgBoxResult

            'LOTTERIA
            Dim RiscSianoServizi As Boolean = False
            ' The NR payment flags and amounts apply only to a returned sale made on this printer.
            ' Each one adds a "5/" payment line and lowers TotSPV by its amount.
            Dim RiscSianoFatture As Boolean = False
            Dim PrezzoRiscServizinum As Double = 0
            Dim PrezzoRiscFatturenum As Double = 0
            Dim PrezzoRiscServizi As String = ""
            Dim PrezzoRiscFatture As String = ""
            ' TotSPV adds up the returned amounts and subtracts the NR payments, and only a
            ' positive remainder adds the closing payment. Example: 100 at 22% with 30 of NR
            ' servizi leaves 70, so "5/1/0////" is appended; with 100 of NR servizi the remainder
            ' is 0 and no closing payment is sent.
            Dim TotSPV As Double = 0
            ' BuoniAcquisto becomes True only when a lottery code comes with a sale from another
            ' printer. It adds the "I/" command and selects the header layout that carries the
            ' serial.
            Dim BuoniAcquisto As Boolean = False
            ' Progressivo takes two characters from each printer answer and is only tested in the
            ' return path's error branch.
            Dim Progressivo As String

            ' A value of 2 skips this whole return section and continues with the cancellation
            ' section after it. Any other value runs the return section, which always ends in an
            ' Exit Sub.
            If TastoSeloECR = 2 Then
            Else
                ' RadioButton1 means the return refers to a numbered sale document. RadioButton2
                ' to RadioButton4 instead set Tipo to POS, VR or ND, and the header then carries
                ' only the date and Tipo.
                If RadioButton1.Checked = True Then
                    ' Closure number and document number are required only for a sale document;
                    ' the other types leave them out of the header.
                    If TextBox5.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Inserire il Numero di Chiusura Fiscale del Documento di Vendita!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox5.Focus()
                        Exit Sub
                    End If
                    If TextBox4.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Inserire il Numero del Documento di Vendita!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox4.Focus()
                        Exit Sub
                    End If
                    ' An empty serial means the sale was made on this printer. Any typed serial
                    ' must be exactly 11 characters, otherwise the return is refused.
                    If TextBox6.Text.Trim.Length = 0 Then
                        Matricola = Module1.Matricola
                    Else
                        If TextBox6.Text.Trim.Length <> 11 Then
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! La Matricola della stampante RT che ha prodotto il Documento di Vendita deve essere di 11 caratteri!", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            TextBox6.Focus()
                            Exit Sub
                        Else
                            Matricola = TextBox6.Text.Trim
                        End If
                    End If

                    ' An empty lottery code is allowed, but a non-empty one must be exactly 8
                    ' characters.
                    CodLotteria = TextBox17.Text.Trim

                    If CodLotteria.Length > 0 Then
                        If CodLotteria.Length <> 8 Then
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! Il Codice Lotteria presente sul Documento di Vendita deve essere di 8 caratteri!", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            TextBox17.Focus()
                            Exit Sub
                        End If
                    End If

                    ' Typing this printer's own serial in TextBox6 also counts as a local sale, so
                    ' BuoniAcquisto stays False in that case.
                    If CodLotteria.Length > 0 And Matricola <> Module1.Matricola Then
                        BuoniAcquisto = True
                    End If

                    ' The NR payment options are read only for sales made on this printer. For a
                    ' foreign serial, CheckBox1 and CheckBox2 are ignored and no NR payment lines
                    ' are built.
                    If Matricola = Module1.Matricola Then
                        RiscSianoServizi = CheckBox1.Checked
                        RiscSianoFatture = CheckBox2.Checked

                        If RiscSianoServizi = True Then
                            ' The amount field is required once its check box is ticked; an empty
                            ' field stops the return here.
                            PrezzoRiscServizi = TextBox2.Text.Trim
                            If PrezzoRiscServizi.Length = 0 Then
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                MsgBox("ATTENZIONE!! Si è selezionata la presenza di pagamento NON RISCOSSO SERVIZI! Indicare l'importo totale di questo tipo di pagamento.", MsgBoxStyle.Exclamation, "Avviso")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                TextBox2.Focus()
                                Exit Sub
                            Else
                                ' The number is parsed from the raw text with the Italian decimal
                                ' comma, before the comma is swapped for a dot, while the dot form
                                ' is what goes to the printer. Zero is refused the same way as an
                                ' empty field.
                                PrezzoRiscServizinum = Convert.ToDouble(PrezzoRiscServizi, New Globalization.CultureInfo("it-IT"))

                                If PrezzoRiscServizinum = 0 Then
                                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                    MsgBox("ATTENZIONE!! Si è selezionata la presenza di pagamento NON RISCOSSO SERVIZI! Indicare l'importo totale di questo tipo di pagamento.", MsgBoxStyle.Exclamation, "Avviso")
                                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                    TextBox2.Focus()
                                    Exit Sub
                                End If

                                ' After this step "30" becomes "30.00" and "12,5" becomes "12.5",
                                ' so the printer string always carries a dot.
                                PrezzoRiscServizi = Replace(PrezzoRiscServizi, ",", ".")

                                Punto = PrezzoRiscServizi.IndexOf(".")
                                If Punto = -1 Then
                                    PrezzoRiscServizi = PrezzoRiscServizi & ".00"
                                End If

                                ' PagamentoNRservizi is the payment code placed in the "5/"
                                ' command. If it is empty the return is refused instead of being
                                ' sent without the NR payment. This is checked only after the
                                ' amount has been parsed.
                                If PagamentoNRservizi.Length = 0 Then
                                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                    MsgBox("ATTENZIONE!! Impossibile eseguire il Reso Merce per mancanza del Pagamento NON RISCOSSO SERVIZI! Verificare in configurazione pagamenti e riprovare.", MsgBoxStyle.Exclamation, "Avviso")
                                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                    Exit Sub
                                End If

                            End If
                        End If

                        ' The same checks and conversion as for servizi apply here, using
                        ' TextBox3, PrezzoRiscFatture and PagamentoNRfatture.
                        If RiscSianoFatture = True Then
                            PrezzoRiscFatture = TextBox3.Text.Trim
                            If PrezzoRiscFatture.Length = 0 Then
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                MsgBox("ATTENZIONE!! Si è selezionata la presenza di pagamento NON RISCOSSO FATTURE! Indicare l'importo totale di questo tipo di pagamento.", MsgBoxStyle.Exclamation, "Avviso")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                TextBox3.Focus()
                                Exit Sub
                            Else
                                ' Text that is not a number in Italian format makes Convert throw,
                                ' and the handler does not catch it.
                                PrezzoRiscFatturenum = Convert.ToDouble(PrezzoRiscFatture, New Globalization.CultureInfo("it-IT"))

                                If PrezzoRiscFatturenum = 0 Then
                                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                    MsgBox("ATTENZIONE!! Si è selezionata la presenza di pagamento NON RISCOSSO FATTURE! Indicare l'importo totale di questo tipo di pagamento.", MsgBoxStyle.Exclamation, "Avviso")
                                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                    TextBox3.Focus()
                                    Exit Sub
                                End If

                                PrezzoRiscFatture = Replace(PrezzoRiscFatture, ",", ".")

                                Punto = PrezzoRiscFatture.IndexOf(".")
                                If Punto = -1 Then
                                    PrezzoRiscFatture = PrezzoRiscFatture & ".00"
                                End If

                                If PagamentoNRfatture.Length = 0 Then
                                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                    MsgBox("ATTENZIONE!! Impossibile eseguire il Reso Merce per mancanza del Pagamento NON RISCOSSO FATTURE! Verificare in configurazione pagamenti e riprovare.", MsgBoxStyle.Exclamation, "Avviso")
                                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If

                ElseIf RadioButton2.Checked = True Then
                    ' For a non-sale return Tipo ends up in the header, for example "-/" date
                    ' "/////POS/".
                    Tipo = "POS"
                ElseIf RadioButton3.Checked = True Then
                    Tipo = "VR"
                ElseIf RadioButton4.Checked = True Then
                    Tipo = "ND"
                End If

                ' The five boxes map to the rates 0, 4, 5, 10 and 22 in that order: TextBox16,
                ' TextBox15, TextBox14, TextBox7 and TextBox8.
                PrezzoPagIVA0 = TextBox16.Text.Trim
                PrezzoPagIVA4 = TextBox15.Text.Trim
                PrezzoPagIVA5 = TextBox14.Text.Trim
                PrezzoPagIVA10 = TextBox7.Text.Trim
                PrezzoPagIVA22 = TextBox8.Text.Trim

                ' At least one VAT box must contain text. The check after parsing also rejects
                ' boxes that hold only zeros, such as every box set to "0".
                If PrezzoPagIVA0.Length = 0 And PrezzoPagIVA4.Length = 0 And PrezzoPagIVA5.Length = 0 And PrezzoPagIVA10.Length = 0 And PrezzoPagIVA22.Length = 0 Then
                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                    MsgBox("ATTENZIONE!! Inserire il Prezzo Totale della Aliquota IVA associata all'articolo reso!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                    TextBox16.Focus()
                    Exit Sub
                End If

                If PrezzoPagIVA0.Length > 0 Then
                    ' Each amount is parsed with the Italian culture, so "12,50" reads as 12.5.
                    Preziva0 = Convert.ToDouble(PrezzoPagIVA0, New Globalization.CultureInfo("it-IT"))
                End If
                If PrezzoPagIVA4.Length > 0 Then
                    Preziva4 = Convert.ToDouble(PrezzoPagIVA4, New Globalization.CultureInfo("it-IT"))
                End If
                If PrezzoPagIVA5.Length > 0 Then
                    Preziva5 = Convert.ToDouble(PrezzoPagIVA5, New Globalization.CultureInfo("it-IT"))
                End If
                If PrezzoPagIVA10.Length > 0 Then
                    Preziva10 = Convert.ToDouble(PrezzoPagIVA10, New Globalization.CultureInfo("it-IT"))
                End If
                If PrezzoPagIVA22.Length > 0 Then
                    Preziva22 = Convert.ToDouble(PrezzoPagIVA22, New Globalization.CultureInfo("it-IT"))
                End If

                ' A zero total across all rates would produce a return with no item lines, so it
                ' is refused.
                If Preziva0 = 0 And Preziva4 = 0 And Preziva5 = 0 And Preziva10 = 0 And Preziva22 = 0 Then
                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                    MsgBox("ATTENZIONE!! Inserire il Prezzo Totale della Aliquota IVA associata all'articolo reso!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                    TextBox16.Focus()
                    Exit Sub
                End If

                ' Rate 0 needs an exemption nature. List index 0 is rejected, and index k becomes
                ' "N" followed by k, so index 3 gives "N3", which is sent in the IVA 0 item line.
                If Preziva0 > 0 Then
                    If ComboBox1.SelectedIndex < 1 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Selezionare la Natura di Esenzione dell'aliquota Iva 0 di cui si è inserito il Prezzo Totale!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        ComboBox1.Focus()
                        Exit Sub
                    Else
                        NaturaIVA0 = "N" & ComboBox1.SelectedIndex.ToString.Trim
                    End If
                End If

                ' Each rate with a positive amount needs a department number from its own box:
                ' TextBox9 to TextBox13 for 0, 4, 5, 10 and 22%. Rates left at zero need none.
                If Preziva0 > 0 Then
                    If TextBox9.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per il RESO MERCE di Aliquota Iva 0!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox9.Focus()
                        Exit Sub
                    Else
                        RepartoIVA0 = TextBox9.Text.Trim
                    End If
                End If

                If Preziva4 > 0 Then
                    If TextBox10.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per il RESO MERCE di Aliquota Iva 4%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox10.Focus()
                        Exit Sub
                    Else
                        RepartoIVA4 = TextBox10.Text.Trim
                    End If
                End If

                If Preziva5 > 0 Then
                    If TextBox11.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per il RESO MERCE di Aliquota Iva 5%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox11.Focus()
                        Exit Sub
                    Else
                        RepartoIVA5 = TextBox11.Text.Trim
                    End If
                End If

                If Preziva10 > 0 Then
                    If TextBox12.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per il RESO MERCE di Aliquota Iva 10%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox12.Focus()
                        Exit Sub
                    Else
                        RepartoIVA10 = TextBox12.Text.Trim
                    End If
                End If

                ' Validation ends with the 22% department. Nothing has been sent to the printer
                ' yet, so every exit so far leaves the printer untouched.
                If Preziva22 > 0 Then
                    If TextBox13.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per il RESO MERCE di Aliquota Iva 22%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox13.Focus()
                        Exit Sub
                    Else
                        RepartoIVA22 = TextBox13.Text.Trim
                    End If
                End If

                ' Day and month are padded to two digits and the year is appended. Day 5 and month
                ' 3 give "0503" followed by the four-digit year.
                DataCalendario = DateTimePicker2.Value.Day.ToString.Trim.PadLeft(2, "0") + DateTimePicker2.Value.Month.ToString.Trim.PadLeft(2, "0") + DateTimePicker2.Value.Year.ToString.Trim

                ' DataDocumento splits the same digits with slashes ("05/03/" then the year) and
                ' appears only in the confirmation texts; the commands use DataCalendario.
                DataDocumento = DataCalendario.Substring(0, 2) & "/" & DataCalendario.Substring(2, 2) & "/" & DataCalendario.Substring(4)

                ' These values are parsed again for every document type. For POS, VR or ND an
                ' empty box gives 0, while non-numeric text makes Convert throw.
                NumeroDocumento = TextBox4.Text.Trim
                If NumeroDocumento.Length = 0 Then
                    TotNumerario = 0
                Else
                    TotNumerario = Convert.ToInt64(NumeroDocumento)
                End If
                NumeroChiusura = TextBox5.Text.Trim
                If NumeroChiusura.Length = 0 Then
                    NumChiusura = 0
                Else
                    NumChiusura = Convert.ToInt32(NumeroChiusura)
                End If

                ' The confirmation defaults to No (DefaultButton2).
                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav") : End If
                If RadioButton1.Checked = True Then
                    ' Only the sale-document text shows the document and closure numbers; the
                    ' other three mention just the type and the date.
                    OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma il RESO MERCE del documento di vendita numero " & TotNumerario.ToString.Trim & " del " & DataDocumento & " della Chiusura Fiscale numero " & NumChiusura.ToString.Trim & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                ElseIf RadioButton2.Checked = True Then
                    OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma il RESO MERCE associato al Documento POS del " & DataDocumento & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                ElseIf RadioButton3.Checked = True Then
                    OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma il RESO MERCE associato al Vuoto a rendere del " & DataDocumento & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                ElseIf RadioButton4.Checked = True Then
                    OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma il RESO MERCE associato alla voce ALTRO del " & DataDocumento & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                End If
                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                ' Answering No exits before the wait cursor, LockKey or Timer2 are touched.
                If OperazioneRisConferma = vbNo Then
                    Exit Sub
                End If

                ' From here on the handler is exchanging commands with the printer.
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                LockKey = True
                ' Timer2 stays disabled until one of the exits below turns it back on with a 200
                ' ms interval.
                Timer2.Enabled = False

                ' Array elements start as Nothing, and the send loop reads Invio.Length, so every
                ' slot is set to an empty string first.
                For j = 0 To 8
                    Comm(j) = ""
                Next

                ' For a local sale the lottery code goes after a double slash following the
                ' document number: with closure 12, number 34 and no code the header ends
                ' "/12/34////". For a foreign sale the serial follows the number directly, giving
                ' "/12/34/" serial "///".
                If RadioButton1.Checked = True Then
                    If BuoniAcquisto = False Then
                        If Matricola = Module1.Matricola Then
                            Comm(0) = "-/" & DataCalendario & "/" & NumChiusura.ToString.Trim & "/" & TotNumerario.ToString.Trim & "//" & CodLotteria & "//"
                        Else
                            Comm(0) = "-/" & DataCalendario & "/" & NumChiusura.ToString.Trim & "/" & TotNumerario.ToString.Trim & "/" & Matricola & "///"
                        End If
                    Else
                        ' BuoniAcquisto can only be True with a foreign serial, so this repeats
                        ' the foreign layout.
                        Comm(0) = "-/" & DataCalendario & "/" & NumChiusura.ToString.Trim & "/" & TotNumerario.ToString.Trim & "/" & Matricola & "///"
                    End If
                Else
                    ' A non-sale return sends a date-only header with Tipo in the last field, for
                    ' example "-/" date "/////VR/".
                    Comm(0) = "-/" & DataCalendario & "/////" & Tipo & "/"
                End If

                ' The "I/" command with the lottery code takes slot 1, right after the header, and
                ' shifts the item lines down by one.
                If BuoniAcquisto = True Then
                    Comm(NumCom) = "I/" & CodLotteria & "/0/"
                    NumCom = NumCom + 1
                End If

                ' At most nine slots are needed: header, five item lines, two NR payments and the
                ' closing payment. The "I/" line appears only for a foreign serial, and then no NR
                ' lines are built, so Comm(0) to Comm(8) is never exceeded.
                TotSPV = 0
                If Preziva0 > 0 Then
                    PrezzoPagIVA0 = Replace(PrezzoPagIVA0, ",", ".")
                    Punto = PrezzoPagIVA0.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA0 = PrezzoPagIVA0 & ".00"
                    End If
                    ' Item lines use mode N, quantity 1.00 and the whole rate total as the price.
                    ' The rate-0 line carries its nature after the rate field; the other lines
                    ' carry their rate (4, 5, 10, 22) and leave the nature empty.
                    Comm(NumCom) = "3/N/RESO PER IVA 0//1.00/" & PrezzoPagIVA0 & "/" & RepartoIVA0 & "/0/" & NaturaIVA0 & "//"
                    NumCom = NumCom + 1
                    ' TotSPV adds the parsed Double, not the text, so "12,5" adds 12.5.
                    TotSPV = TotSPV + Preziva0
                End If
                If Preziva4 > 0 Then
                    PrezzoPagIVA4 = Replace(PrezzoPagIVA4, ",", ".")
                    Punto = PrezzoPagIVA4.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA4 = PrezzoPagIVA4 & ".00"
                    End If
                    Comm(NumCom) = "3/N/RESO PER IVA 4%//1.00/" & PrezzoPagIVA4 & "/" & RepartoIVA4 & "/4///"
                    NumCom = NumCom + 1
                    TotSPV = TotSPV + Preziva4
                End If
                If Preziva5 > 0 Then
                    PrezzoPagIVA5 = Replace(PrezzoPagIVA5, ",", ".")
                    Punto = PrezzoPagIVA5.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA5 = PrezzoPagIVA5 & ".00"
                    End If
                    Comm(NumCom) = "3/N/RESO PER IVA 5%//1.00/" & PrezzoPagIVA5 & "/" & RepartoIVA5 & "/5///"
                    NumCom = NumCom + 1
                    TotSPV = TotSPV + Preziva5
                End If
                If Preziva10 > 0 Then
                    PrezzoPagIVA10 = Replace(PrezzoPagIVA10, ",", ".")
                    Punto = PrezzoPagIVA10.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA10 = PrezzoPagIVA10 & ".00"
                    End If
                    Comm(NumCom) = "3/N/RESO PER IVA 10%//1.00/" & PrezzoPagIVA10 & "/" & RepartoIVA10 & "/10///"
                    NumCom = NumCom + 1
                    TotSPV = TotSPV + Preziva10
                End If
                If Preziva22 > 0 Then
                    PrezzoPagIVA22 = Replace(PrezzoPagIVA22, ",", ".")
                    Punto = PrezzoPagIVA22.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA22 = PrezzoPagIVA22 & ".00"
                    End If
                    Comm(NumCom) = "3/N/RESO PER IVA 22%//1.00/" & PrezzoPagIVA22 & "/" & RepartoIVA22 & "/22///"
                    NumCom = NumCom + 1
                    TotSPV = TotSPV + Preziva22
                End If

                'GESTIONE PAGAMENTO - CONGUAGLIO IMMEDIATO - PER SERVIZI
                If RadioButton1.Checked = True Then
                    If RiscSianoServizi = True And PagamentoNRservizi.Length > 0 Then
                        ' The payment line carries the configured code, the dot-formatted amount
                        ' and the NR/SE marker. The fatture line below uses NR/SF instead.
                        Comm(NumCom) = "5/" & PagamentoNRservizi & "/" & PrezzoRiscServizi & "////NR/SE/"
                        NumCom = NumCom + 1
                        TotSPV = TotSPV - PrezzoRiscServizinum
                    End If

                    If RiscSianoFatture = True And PagamentoNRfatture.Length > 0 Then
                        Comm(NumCom) = "5/" & PagamentoNRfatture & "/" & PrezzoRiscFatture & "////NR/SF/"
                        NumCom = NumCom + 1
                        TotSPV = TotSPV - PrezzoRiscFatturenum
                    End If
                End If

                'FINE GESTIONE PAGAMENTO - CONGUAGLIO IMMEDIATO - PER FATTURE
                If TotSPV > 0 Then
                    ' The closing payment is sent only when TotSPV is above zero. When the NR
                    ' payments cover the whole return, none is sent. NumCom is not advanced
                    ' because nothing follows.
                    Comm(NumCom) = "5/1/0////"
                End If

                ' Commands are sent strictly in slot order and empty slots are skipped. The
                ' printer therefore receives the header, the lottery command, the items, the NR
                ' payments and then the closing payment.
                For j = 0 To 8

                    Invio = Comm(j)
                    If Invio.Length > 0 Then
                        ' CommType 1 uses the serial port, 2 uses UDP and any other value uses
                        ' TCP.
                        If Module1.CommType = 1 Then
                            Ok = InviaUnoRS232(Invio)
                        ElseIf Module1.CommType = 2 Then
                            Ok = InviaUnoUDP(Invio)
                        Else
                            Ok = InviaUnoTCP(Invio)
                        End If
                        ' A False result means the exchange itself failed. The whole return is
                        ' abandoned, with the cursor, LockKey and Timer2 restored.
                        If Ok = False Then
                            Me.Cursor = System.Windows.Forms.Cursors.Default
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! Invio comandi per RESO MERCE non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            LockKey = False
                            Timer2.Interval = 200
                            Timer2.Enabled = True
                            Exit Sub
                        End If
                        ' The first two characters of RitornaCom are the status, and "00" means
                        ' success. Characters 7 and 8 go to Progressivo, so the answer has to be
                        ' at least eight characters long.
                        Ritorno = RitornaCom.Substring(0, 2)
                        Progressivo = RitornaCom.Substring(6, 2)
                        If Ritorno <> "00" Then
                            ' A "1A" answer waits 50 ms and is retried without a message.
                            ' Decrementing j and then reaching Next brings j back to the same
                            ' slot: at j = 3 the decrement gives 2 and Next makes it 3 again.
                            If Ritorno = "1A" Then
                                Thread.Sleep(50)
                                j = j - 1
                            End If
                            ' Paper end, an open cover and a disconnected display each wait for
                            ' the user's OK and then resend the same slot the same way.
                            If Ritorno = cPaperEnd Then
                                Me.Cursor = System.Windows.Forms.Cursors.Default
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                MsgBox("ATTENZIONE!! Fine Carta. Inserire la carta e premere OK per riprovare!", MsgBoxStyle.Exclamation, "Avviso")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                j = j - 1
                            End If
                            If Ritorno = cSpoOpen Then
                                Me.Cursor = System.Windows.Forms.Cursors.Default
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                MsgBox("ATTENZIONE!! Sportello aperto. Chiudere lo sportello e premere OK per riprovare!", MsgBoxStyle.Exclamation, "Avviso")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                j = j - 1
                            End If
                            If Ritorno = cDispNok Then
                                Me.Cursor = System.Windows.Forms.Cursors.Default
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                                MsgBox("ATTENZIONE!! Display disconnesso. Connettere il display e premere OK per riprovare!", MsgBoxStyle.Exclamation, "Avviso")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                j = j - 1
                            End If
                            ' This line skips every recoverable status, so only the other non-"00"
                            ' codes reach the error handling below.
                            If Ritorno = "1A" Or Ritorno = cPaperEnd Or Ritorno = cSpoOpen Or Ritorno = cDispNok Then Continue For
                            ' Any other status is final. DammiPostaction is called with the code,
                            ' and the messages below then show MsgCodice and MsgDescrizione.
                            DammiPostaction(Ritorno)
                            Me.Cursor = System.Windows.Forms.Cursors.Default

                            ' For Progressivo 04 to 07 the message says the return document is
                            ' already open on the RT. The user may then send "+/", and the handler
                            ' exits after that send whatever answer it gets.
                            If Progressivo = "04" Or Progressivo = "05" Or Progressivo = "06" Or Progressivo = "07" Then
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav") : End If
                                OperazioneRis = MsgBox("ATTENZIONE!! Invio dati RESO MERCE a stampante non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & "! Il Documento di reso è stato aperto sulla RT. Si vuole annullare il documento di reso in ERRORE?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Errore e Richiesta di Conferma")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                                If OperazioneRis = MsgBoxResult.Yes Then
                                    ' This cancel command is sent over the same channel that
                                    ' CommType selects, and its answer is not read from
                                    ' RitornaCom.
                                    Invio = "+/"
                                    If Module1.CommType = 1 Then
                                        Ok = InviaUnoRS232(Invio)
                                    ElseIf Module1.CommType = 2 Then
                                        Ok = InviaUnoUDP(Invio)
                                    Else
                                        Ok = InviaUnoTCP(Invio)
                                    End If
                                End If
                            Else
                                ' Any other Progressivo value only reports the error; nothing is
                                ' sent to the printer.
                                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav") : End If
                                MsgBox("ATTENZIONE!! Invio dati RESO MERCE a stampante non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
                                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            End If

                            ' Every printer error exit restores LockKey and restarts Timer2 at 200
                            ' ms, the same as the failure exit above.
                            LockKey = False
                            Timer2.Interval = 200
                            Timer2.Enabled = True
                            Exit Sub
                        End If
                    End If

                Next
                ' This is reached only when every non-empty slot answered "00".
                Me.Cursor = System.Windows.Forms.Cursors.Default
                If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                MsgBox("ATTENZIONE!! Invio comandi per RESO MERCE eseguito con successo!", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If

                'ora si chiude
                ChiudiPannelliECR(1)
                ' TastoSeloECR is reset to 0 before SettaColoreTastiECR runs, so that call sees
                ' the cleared value.
                TastoSeloECR = 0
                SettaColoreTastiECR()

                LockKey = False
                Timer2.Interval = 200
                Timer2.Enabled = True

                ' This exit ends the return path, so the cancellation code below runs only when
                ' TastoSeloECR is 2.
                Exit Sub

            End If

            ' A sale document whose serial box is empty or equals this printer's serial is treated
            ' as local, and its cancellation sends the header alone. AnnuDoc becomes True in every
            ' other case, which lists the VAT items.
            Dim AnnuDoc As Boolean = False
            BuoniAcquisto = False
            ' BuoniAcquisto and NumCom are reset so that optional commands again start in slot 1,
            ' right after the header.
            NumCom = 1

            'controllo se si va a annullare un documento 
            If RadioButton1.Checked = True And (TextBox6.Text.Trim.Length = 0 Or TextBox6.Text.Trim = Module1.Matricola) Then
                'Controllo se la voce del documento è stata riempita come deve essere
                'altrimenti ho un errore nella gestione dei dati
                If TextBox5.Text.Trim.Length = 0 Then
                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                    MsgBox("ATTENZIONE!! Inserire il Numero di Chiusura Fiscale del Documento di Vendita!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                    TextBox5.Focus()
                    Exit Sub
                End If
                If TextBox4.Text.Trim.Length = 0 Then
                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                    MsgBox("ATTENZIONE!! Inserire il Numero del Documento di Vendita!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                    TextBox4.Focus()
                    Exit Sub
                End If

                ' In this branch the sale is local, so the serial of this printer is used.
                Matricola = Module1.Matricola

                ' For a local cancellation the lottery code is only length-checked. It goes into
                ' the header and never into an "I/" line.
                CodLotteria = TextBox17.Text.Trim

                If CodLotteria.Length > 0 Then
                    If CodLotteria.Length <> 8 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Il Codice Lotteria presente sul Documento di Vendita deve essere di 8 caratteri!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox17.Focus()
                        Exit Sub
                    End If
                End If

                Tipo = ""
                NumeroDocumento = TextBox4.Text.Trim
                ' Both numbers are parsed here and again after the branches, with the same result.
                TotNumerario = Convert.ToInt64(NumeroDocumento)
                NumeroChiusura = TextBox5.Text.Trim
                NumChiusura = Convert.ToInt32(NumeroChiusura)
            Else
                ' A sale from another printer, or a POS, VR or ND document, must list its VAT
                ' items and departments, validated as in the return path.
                AnnuDoc = True
                PrezzoPagIVA0 = TextBox16.Text.Trim
                PrezzoPagIVA4 = TextBox15.Text.Trim
                PrezzoPagIVA5 = TextBox14.Text.Trim
                PrezzoPagIVA10 = TextBox7.Text.Trim
                PrezzoPagIVA22 = TextBox8.Text.Trim

                ' The same two-stage amount check as for returns applies: some text first, then a
                ' total that is not zero.
                If PrezzoPagIVA0.Length = 0 And PrezzoPagIVA4.Length = 0 And PrezzoPagIVA5.Length = 0 And PrezzoPagIVA10.Length = 0 And PrezzoPagIVA22.Length = 0 Then
                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                    MsgBox("ATTENZIONE!! Inserire il Prezzo Totale della Aliquota IVA associata all'articolo per l'annullo!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                    TextBox16.Focus()
                    Exit Sub
                End If

                If PrezzoPagIVA0.Length > 0 Then
                    ' Unlike the return path, these amounts are parsed with the current culture
                    ' instead of it-IT, so which decimal separator is accepted depends on the
                    ' machine's regional settings.
                    Preziva0 = Convert.ToDouble(PrezzoPagIVA0)
                End If
                If PrezzoPagIVA4.Length > 0 Then
                    Preziva4 = Convert.ToDouble(PrezzoPagIVA4)
                End If
                If PrezzoPagIVA5.Length > 0 Then
                    Preziva5 = Convert.ToDouble(PrezzoPagIVA5)
                End If
                If PrezzoPagIVA10.Length > 0 Then
                    Preziva10 = Convert.ToDouble(PrezzoPagIVA10)
                End If
                If PrezzoPagIVA22.Length > 0 Then
                    Preziva22 = Convert.ToDouble(PrezzoPagIVA22)
                End If

                If Preziva0 = 0 And Preziva4 = 0 And Preziva5 = 0 And Preziva10 = 0 And Preziva22 = 0 Then
                    If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                    MsgBox("ATTENZIONE!! Inserire il Prezzo Totale della Aliquota IVA associata all'articolo per l'annullo!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                    TextBox16.Focus()
                    Exit Sub
                End If
                ' The same nature rule applies: index 0 is rejected and index k becomes "N"
                ' followed by k.
                If Preziva0 > 0 Then
                    If ComboBox1.SelectedIndex < 1 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Selezionare la Natura di Esenzione dell'aliquota Iva 0 di cui si è inserito il Prezzo Totale!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        ComboBox1.Focus()
                        Exit Sub
                    Else
                        NaturaIVA0 = "N" & ComboBox1.SelectedIndex.ToString.Trim
                    End If
                End If
                If Preziva0 > 0 Then
                    If TextBox9.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per l'ANNULLO di Aliquota Iva 0!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox9.Focus()
                        Exit Sub
                    Else
                        RepartoIVA0 = TextBox9.Text.Trim
                    End If
                End If
                If Preziva4 > 0 Then
                    If TextBox10.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per l'ANNULLO di Aliquota Iva 4%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox10.Focus()
                        Exit Sub
                    Else
                        RepartoIVA4 = TextBox10.Text.Trim
                    End If
                End If
                If Preziva5 > 0 Then
                    If TextBox11.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per l'ANNULLO di Aliquota Iva 5%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox11.Focus()
                        Exit Sub
                    Else
                        RepartoIVA5 = TextBox11.Text.Trim
                    End If
                End If
                If Preziva10 > 0 Then
                    If TextBox12.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per l'ANNULLO di Aliquota Iva 10%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox12.Focus()
                        Exit Sub
                    Else
                        RepartoIVA10 = TextBox12.Text.Trim
                    End If
                End If
                If Preziva22 > 0 Then
                    If TextBox13.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Indicare il Numero di Reparto per l'ANNULLO di Aliquota Iva 22%!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox13.Focus()
                        Exit Sub
                    Else
                        RepartoIVA22 = TextBox13.Text.Trim
                    End If
                End If

                ' In this branch RadioButton1 means a sale from another printer, because the local
                ' case was handled above. The closure and document numbers are checked only after
                ' the VAT fields.
                If RadioButton1.Checked = True Then 'documento di vendita
                    Tipo = ""
                    If TextBox5.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Inserire il Numero di Chiusura Fiscale del Documento di Vendita!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox5.Focus()
                        Exit Sub
                    End If
                    If TextBox4.Text.Trim.Length = 0 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Inserire il Numero del Documento di Vendita!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox4.Focus()
                        Exit Sub
                    End If

                    ' TextBox6 is non-empty here and differs from this printer's serial. The
                    ' length test below still requires exactly 11 characters.
                    Matricola = TextBox6.Text.Trim

                    CodLotteria = TextBox17.Text.Trim

                    If CodLotteria.Length > 0 Then
                        If CodLotteria.Length <> 8 Then
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! Il Codice Lotteria presente sul Documento di Vendita deve essere di 8 caratteri!", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            TextBox17.Focus()
                            Exit Sub
                        End If
                    End If

                    If TextBox6.Text.Trim.Length <> 11 Then
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! La Matricola della stampante RT deve essere di 11 caratteri!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        TextBox6.Focus()
                        Exit Sub
                    Else
                        Matricola = TextBox6.Text.Trim
                    End If
                    NumeroDocumento = TextBox4.Text.Trim
                    ' The numbers are parsed here only after both boxes were found non-empty;
                    ' non-numeric text still makes Convert throw.
                    TotNumerario = Convert.ToInt64(NumeroDocumento)
                    NumeroChiusura = TextBox5.Text.Trim
                    NumChiusura = Convert.ToInt32(NumeroChiusura)

                    ' A lottery code together with a foreign serial adds the "I/" command, as in
                    ' the return path.
                    If CodLotteria.Length > 0 Then

                        BuoniAcquisto = True

                    End If

                ElseIf RadioButton2.Checked = True Then
                    ' Non-sale types clear the serial and lottery code, so the header carries only
                    ' the date and Tipo.
                    Tipo = "POS"
                    Matricola = ""
                    CodLotteria = ""

                ElseIf RadioButton3.Checked = True Then
                    Tipo = "VR"
                    Matricola = ""
                    CodLotteria = ""

                ElseIf RadioButton4.Checked = True Then
                    Tipo = "ND"
                    Matricola = ""
                    CodLotteria = ""

                End If

            End If

            ' The date and numbers are rebuilt here for every cancellation. For non-sale types,
            ' empty boxes give 0.
            DataCalendario = DateTimePicker2.Value.Day.ToString.Trim.PadLeft(2, "0") + DateTimePicker2.Value.Month.ToString.Trim.PadLeft(2, "0") + DateTimePicker2.Value.Year.ToString.Trim

            DataDocumento = DataCalendario.Substring(0, 2) & "/" & DataCalendario.Substring(2, 2) & "/" & DataCalendario.Substring(4)

            NumeroDocumento = TextBox4.Text.Trim
            If NumeroDocumento.Length = 0 Then
                TotNumerario = 0
            Else
                TotNumerario = Convert.ToInt64(NumeroDocumento)
            End If
            NumeroChiusura = TextBox5.Text.Trim
            If NumeroChiusura.Length = 0 Then
                NumChiusura = 0
            Else
                NumChiusura = Convert.ToInt32(NumeroChiusura)
            End If

            ' The default button is again No.
            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav") : End If
            If RadioButton1.Checked = True Then
                OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma l'ANNULLO del documento di vendita numero " & TotNumerario.ToString.Trim & " del " & DataDocumento & " della Chiusura Fiscale numero " & NumChiusura.ToString.Trim & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            ElseIf RadioButton2.Checked = True Then
                OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma l'ANNULLO associato al Documento POS del " & DataDocumento & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            ElseIf RadioButton3.Checked = True Then
                OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma l'ANNULLO associato al Vuoto a rendere del " & DataDocumento & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            ElseIf RadioButton4.Checked = True Then
                OperazioneRisConferma = MsgBox("ATTENZIONE!! Si conferma l'ANNULLO associato alla voce ALTRO del " & DataDocumento & "?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            End If
            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
            ' Answering No exits before LockKey is set or Timer2 is stopped.
            If OperazioneRisConferma = vbNo Then
                Exit Sub
            End If

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            LockKey = True
            Timer2.Enabled = False

            ' Only slots 0 to 7 are cleared and sent. The largest cancellation (header, "I/", five
            ' items and closing payment) needs exactly eight.
            For j = 0 To 7
                Comm(j) = ""
            Next

            ' The cancellation header is "+/1/" followed by date, closure and number. A local sale
            ' adds the lottery code after the number. A foreign sale puts the serial after a
            ' double slash: closure 12, number 34 and serial S give "+/1/" date "/12/34//S//".
            If RadioButton1.Checked = True Then
                If BuoniAcquisto = False Then
                    If Matricola = Module1.Matricola Then
                        Comm(0) = "+/1/" & DataCalendario & "/" & NumChiusura.ToString.Trim & "/" & TotNumerario.ToString.Trim & "/" & CodLotteria & "///"
                    Else
                        Comm(0) = "+/1/" & DataCalendario & "/" & NumChiusura.ToString.Trim & "/" & TotNumerario.ToString.Trim & "//" & Matricola & "//"
                    End If
                Else
                    Comm(0) = "+/1/" & DataCalendario & "/" & NumChiusura.ToString.Trim & "/" & TotNumerario.ToString.Trim & "//" & Matricola & "//"
                End If
            Else
                ' A non-sale cancellation sends "+/1/" date "/////" Tipo "/".
                Comm(0) = "+/1/" & DataCalendario & "/////" & Tipo & "/"
            End If

            ' This is True only for a foreign sale document with a lottery code, set in the
            ' AnnuDoc branch.
            If BuoniAcquisto = True Then
                Comm(NumCom) = "I/" & CodLotteria & "/0/"
                NumCom = NumCom + 1
            End If

            ' Only the itemised cancellation sends item lines. It always ends with "5/1/0////",
            ' because there are no NR payments here to offset the total.
            If AnnuDoc = True Then
                If Preziva0 > 0 Then
                    PrezzoPagIVA0 = Replace(PrezzoPagIVA0, ",", ".")
                    Punto = PrezzoPagIVA0.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA0 = PrezzoPagIVA0 & ".00"
                    End If

                    ' This uses the same layout as the return lines, but with mode V and ANNULLO
                    ' descriptions.
                    Comm(NumCom) = "3/V/ANNULLO IVA 0//1.00/" & PrezzoPagIVA0 & "/" & RepartoIVA0 & "/0/" & NaturaIVA0 & "//"

                    NumCom = NumCom + 1
                End If
                If Preziva4 > 0 Then
                    PrezzoPagIVA4 = Replace(PrezzoPagIVA4, ",", ".")
                    Punto = PrezzoPagIVA4.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA4 = PrezzoPagIVA4 & ".00"
                    End If

                    Comm(NumCom) = "3/V/ANNULLO IVA 4%//1.00/" & PrezzoPagIVA4 & "/" & RepartoIVA4 & "/4///"

                    NumCom = NumCom + 1
                End If
                If Preziva5 > 0 Then
                    PrezzoPagIVA5 = Replace(PrezzoPagIVA5, ",", ".")
                    Punto = PrezzoPagIVA5.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA5 = PrezzoPagIVA5 & ".00"
                    End If

                    Comm(NumCom) = "3/V/ANNULLO IVA 5%//1.00/" & PrezzoPagIVA5 & "/" & RepartoIVA5 & "/5///"

                    NumCom = NumCom + 1
                End If
                If Preziva10 > 0 Then
                    PrezzoPagIVA10 = Replace(PrezzoPagIVA10, ",", ".")
                    Punto = PrezzoPagIVA10.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA10 = PrezzoPagIVA10 & ".00"
                    End If

                    Comm(NumCom) = "3/V/ANNULLO IVA 10%//1.00/" & PrezzoPagIVA10 & "/" & RepartoIVA10 & "/10///"

                    NumCom = NumCom + 1
                End If
                If Preziva22 > 0 Then
                    PrezzoPagIVA22 = Replace(PrezzoPagIVA22, ",", ".")
                    Punto = PrezzoPagIVA22.IndexOf(".")
                    If Punto = -1 Then
                        PrezzoPagIVA22 = PrezzoPagIVA22 & ".00"
                    End If

                    Comm(NumCom) = "3/V/ANNULLO IVA 22%//1.00/" & PrezzoPagIVA22 & "/" & RepartoIVA22 & "/22///"

                    NumCom = NumCom + 1
                End If


                ' The closing payment is written at the next free slot; NumCom is not advanced
                ' because nothing follows.
                Comm(NumCom) = "5/1/0////"

            End If

            ' This is the same send-and-retry loop as in the return path, limited to slots 0 to 7.
            For j = 0 To 7

                Invio = Comm(j)
                If Invio.Length > 0 Then
                    If Module1.CommType = 1 Then
                        Ok = InviaUnoRS232(Invio)
                    ElseIf Module1.CommType = 2 Then
                        Ok = InviaUnoUDP(Invio)
                    Else
                        Ok = InviaUnoTCP(Invio)
                    End If
                    ' A failed exchange abandons the cancellation and restores the cursor, LockKey
                    ' and Timer2.
                    If Ok = False Then
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                        MsgBox("ATTENZIONE!! Invio comandi per ANNULLO non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        LockKey = False
                        Timer2.Interval = 200
                        Timer2.Enabled = True
                        Exit Sub
                    End If
                    ' Only the status code is read here. No Progressivo test follows, so any final
                    ' error is reported and the handler exits without offering "+/".
                    Ritorno = RitornaCom.Substring(0, 2)
                    If Ritorno <> "00" Then
                        If Ritorno = "1A" Then
                            Thread.Sleep(50)
                            j = j - 1
                        End If
                        If Ritorno = cPaperEnd Then
                            Me.Cursor = System.Windows.Forms.Cursors.Default
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! Fine Carta. Inserire la carta e premere OK per riprovare!", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            j = j - 1
                        End If
                        If Ritorno = cSpoOpen Then
                            Me.Cursor = System.Windows.Forms.Cursors.Default
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! Sportello aperto. Chiudere lo sportello e premere OK per riprovare!", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            j = j - 1
                        End If
                        If Ritorno = cDispNok Then
                            Me.Cursor = System.Windows.Forms.Cursors.Default
                            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
                            MsgBox("ATTENZIONE!! Display disconnesso. Connettere il display e premere OK per riprovare!", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                            j = j - 1
                        End If
                        ' Recoverable statuses resend the same slot, with j brought back by the
                        ' decrement and Next as in the return path.
                        If Ritorno = "1A" Or Ritorno = cPaperEnd Or Ritorno = cSpoOpen Or Ritorno = cDispNok Then Continue For
                        ' DammiPostaction is called with the status before the message that shows
                        ' MsgCodice and MsgDescrizione.
                        DammiPostaction(Ritorno)
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav") : End If
                        MsgBox("ATTENZIONE!! Invio dati ANNULLO a stampante non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
                        If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
                        LockKey = False
                        Timer2.Interval = 200
                        Timer2.Enabled = True
                        Exit Sub
                    End If
                End If

            Next
            ' Success is reported only after every non-empty slot returned "00".
            Me.Cursor = System.Windows.Forms.Cursors.Default
            If BloccaAudio = False Then : My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav") : End If
            MsgBox("ATTENZIONE!! Invio comandi per ANNULLO eseguito con successo!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then : My.Computer.Audio.Stop() : End If
            'ora si chiude
            ChiudiPannelliECR(1)
            ' This is the same closing sequence as in the return path: panels closed, TastoSeloECR
            ' reset to 0 and button colours refreshed.
            TastoSeloECR = 0
            SettaColoreTastiECR()

            ' This is the normal end of the cancellation path: LockKey is cleared and Timer2
            ' restarts at 200 ms.
            LockKey = False
            Timer2.Interval = 200
            Timer2.Enabled = True

        End If

    End Sub


End Class
