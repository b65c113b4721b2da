' Turns textual REPRINT commands into reprint requests for the cash register and reports each
' outcome through ScriviLog. A single routine matches the command prefix and checks its numbers
' and dates. It then builds a slash-separated "@/" request and sends it over the link chosen by
' CommType. For "last document" commands it first sends "X/" and reads a counter from the reply
' left in RitornaCom. A reply starting with "00" counts as success; any failure stores a code in w
' and jumps to a shared label that logs the matching message. Successful branches leave through
' Exit Sub, so that label runs only on errors, on exceptions or on an unrecognised command, and
' the last of these logs nothing.
Imports System.Net.Sockets
Imports System.IO.Ports
Imports System.io
Imports System.Math
Imports System.Drawing.Printing
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO.Directory



Partial Public Class Main
    Inherits Form


    ''' <summary>
    ''' Returns nothing, so the only visible result is the log. Branches are tried top to bottom and
    ''' the first match ends the routine. This is why the exact "REPRINT:US:" and "REPRINT:UF:"
    ''' tests come before the "REPRINT:US" prefix test. Each prefix test cuts BufCmd with Substring,
    ''' so a command shorter than the prefix being compared throws. The Catch then reports it as a
    ''' structure error (w = 1).
    ''' </summary>
    Private Sub RistampaDocu(ByVal BufCmd As String)
        'REPRINT:SCONTRINI:DATA<DDMMAAAA>:DATA<DDMMAAAA>
        'REPRINT:SCONTRINI:CHIUSURA<numchnum>
        'Ristampa di tutti gli scontrini stampati in uno specifico range di date o in una specifica chiusura
        'REPRINT:FATTURE:DATA<DDMMAAAA>:DATA<DDMMAAAA>
        'Ristampa di tutte le fatture stampate in una data o in uno specifico range di date
        'REPRINT:FATTURE:CHIUSURA<numchnum>
        'Ristampa di tutte le fatture stampate in una specifica chiusura

        Dim BufRis As String, BufDati As String, NumeroUltimoDcf As Long, DataFiscaleStr As String, ChiusuraStr As String, NumeratoreStr As String
        ' The branches share a few of these locals. w carries the error code to the label. StrTmp
        ' holds first the outgoing request and then the two-character reply code, which the
        ' response-error messages print. Trovato holds the result of the last send.
        Dim Codice As String, NumeroConsecutivo As String, TotaleStr As String, DescComm As String, CFCessionario As String, NumeroStampa As Integer
        Dim TipoComando As Integer, i As Integer, w As Integer, AppoggioStr As String, DocumentoKK As Integer, NumeroFatt As Long, NumeroFatt2 As Long
        Dim DataFiscale As String, Chiusura As Integer, StrTmp As String, DataKK As Integer, ChiusuraKK As Integer
        Dim NumeratoreChNum As Integer, NumDCFRistampati As Integer, NumeroStampaIniziale As Integer, NumeroStampaFinale As Integer, NumeratoreChNum2 As Integer
        Dim DataFiscaleStr2 As String, ChiusuraStr2 As String, Codice2 As String, NumeroConsecutivo2 As String, TotaleStr2 As String, TipoPg As Integer
        Dim NumeroDCFRistampati As Integer, DescComm2 As String, CFCessionario2 As String, DataFiscale2 As DateTime, DataFiscale1 As DateTime, Trovato As Boolean
        Dim ChiusuraStr1Fatt As String, ChiusuraStr2Fatt As String, NumeroFattStr1 As String, NumeroFattStr2 As String, Numeratore2ChNum As Integer


        ' Any exception from Substring, Convert or the send helpers lands in the Catch, which
        ' overwrites w with 1. A more specific code already set, such as 5 for a bad closure
        ' number, is lost, and the log shows a structure error instead.
        Try

            'REPRINT:US: Ristampa Ultimo Scontrino
            If BufCmd.ToUpper = "REPRINT:US:" Then
                ' Cleared first, so a CommType outside 1 to 4, which calls no sender, ends up as a
                ' send failure with code 10.
                Trovato = False
                ' CommType picks the transport: 1 serial, 2 UDP, 3 TCP, 4 the TCP_DCR variant.
                ' Each helper returns True when the exchange went through and leaves the reply in
                ' RitornaCom.
                If CommType = 1 Then
                    Trovato = InviaUnoRS232("X/")
                Else
                    If CommType = 2 Then
                        Trovato = InviaUnoUDP("X/")
                    ElseIf CommType = 3 Then
                        Trovato = InviaUnoTCP("X/")
                    ElseIf CommType = 4 Then
                        Trovato = InviaUnoTCP_DCR("X/")
                    End If
                End If

                ' Codes 10 to 13 belong to this branch only: 10 means the "X/" send failed, 11 an
                ' error reply to "X/", 12 and 13 the same two cases for the "@/" request.
                If Not Trovato Then
                    w = 10
                    GoTo ErroreXDocumento
                Else
                    'Legge il Totale del Numeratore 1 Non Chiuso
                    StrTmp = RitornaCom.Substring(0, 2)
                    ' Only the first two reply characters are checked; "00" is treated as success
                    ' and anything else is logged with those two characters.
                    If StrTmp = "00" Then
                        ' Skips a fixed 9-character header, then the text up to the first "/", and
                        ' keeps the next field. InStr is 1-based, so Substring(i) starts just past
                        ' the slash. Example: "a/123/x" gives i = 2 and "123/x", then i = 4 and
                        ' Substring(0, 3) = "123".
                        BufDati = RitornaCom.Substring(9)
                        i = InStr(1, BufDati, "/")
                        BufDati = BufDati.Substring(i)
                        i = InStr(1, BufDati, "/")
                        ChiusuraStr = BufDati.Substring(0, i - 1).Trim
                        ' A field that is not an integer throws FormatException and is reported as
                        ' a structure error through the Catch.
                        Chiusura = Convert.ToInt32(ChiusuraStr)
                    Else
                        w = 11
                        GoTo ErroreXDocumento
                    End If

                    ' The value read from the status reply goes into both range bounds, so the
                    ' request spans just that one value. The sequence is "X/" first, then "@/",
                    ' and the second request cannot be built without the first reply.
                    StrTmp = "@/1/1//" + Chiusura.ToString.Trim + "/" + Chiusura.ToString.Trim + "///1/"
                    'INVIO
                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    ' Trovato now reflects only this second send, because the assignment in the
                    ' dispatch below replaces the earlier result.
                    If Not Trovato Then
                        w = 12
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            ' Success is logged only when OrCompattoVerboso is above zero; errors
                            ' follow the same rule at the label.
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Ultimo Scontrino eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            w = 13
                            GoTo ErroreXDocumento
                        End If
                    End If
                End If
                ' Leaving here skips the error label, which would otherwise run its If chain with
                ' w still 0.
                Exit Sub
            End If

            'REPRINT:UF:
            If BufCmd.ToUpper = "REPRINT:UF:" Then
                'Invia Richiesta Stato Registratore di Cassa
                Trovato = False
                ' Same two-step exchange as the branch above, with codes 20 to 23 so the log tells
                ' the two commands apart.
                If CommType = 1 Then
                    Trovato = InviaUnoRS232("X/")
                Else
                    If CommType = 2 Then
                        Trovato = InviaUnoUDP("X/")
                    ElseIf CommType = 3 Then
                        Trovato = InviaUnoTCP("X/")
                    ElseIf CommType = 4 Then
                        Trovato = InviaUnoTCP_DCR("X/")
                    End If
                End If

                If Not Trovato Then
                    w = 20
                    GoTo ErroreXDocumento
                Else
                    StrTmp = RitornaCom.Substring(0, 2)
                    If StrTmp = "00" Then
                        ' Unlike the previous branch, this one skips three slash-separated fields
                        ' after the 9-character header and reads the fourth. Example:
                        ' "a/b/c/45/..." after the header yields "45".
                        BufDati = RitornaCom.Substring(9)
                        i = InStr(1, BufDati, "/")
                        BufDati = BufDati.Substring(i)
                        i = InStr(1, BufDati, "/")
                        BufDati = BufDati.Substring(i)
                        i = InStr(1, BufDati, "/")
                        BufDati = BufDati.Substring(i)
                        i = InStr(1, BufDati, "/")
                        NumeratoreStr = BufDati.Substring(0, i - 1).Trim
                        NumeratoreChNum = Convert.ToInt32(NumeratoreStr)
                    Else
                        w = 21
                        GoTo ErroreXDocumento
                    End If

                    ' Differs from the "REPRINT:US:" request only in the second field after "@/1/"
                    ' (2 instead of 1) and in using the fourth status field as both bounds.
                    StrTmp = "@/1/2//" + NumeratoreChNum.ToString.Trim + "/" + NumeratoreChNum.ToString.Trim + "///1/"
                    'INVIO
                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    If Not Trovato Then
                        w = 22
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Ultimo Fattura eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            w = 23
                            GoTo ErroreXDocumento
                        End If
                    End If
                End If
                Exit Sub
            End If

            ' Length > 11 excludes the exact 11-character "REPRINT:US:" handled above. A command
            ' such as "REPRINT:US3:" lands here. Substring(0, 10) throws for commands under 10
            ' characters, and the Catch logs that as a structure error.
            If BufCmd.Substring(0, 10).ToUpper = "REPRINT:US" And BufCmd.Length > 11 Then
                'REPRINT:US<NN>:
                'Ristampa dell'ultimo o degli ultimi DCF
                'Invia Richiesta ULTIMO DOCUMENTO
                w = 1
                ' Keeps everything after "REPRINT:US", so for "REPRINT:US3:" BufDati is "3:" and
                ' the count is the text before the first colon.
                BufDati = BufCmd.Substring(10)
                i = InStr(1, BufDati, ":")
                If i = 0 Then GoTo ErroreXDocumento
                ' A missing colon was already rejected with w = 1. An empty count such as
                ' "REPRINT:US:x" gets past the digit loop and then fails in Convert.ToInt32, which
                ' the Catch reports as a structure error.
                NumeratoreStr = BufDati.Substring(0, i - 1)
                NumeratoreChNum = 0
                ' Accepts only the characters 0-9, one at a time; NumeratoreChNum is just the loop
                ' index here. Signs, spaces and letters leave with w = 1.
                Do Until NumeratoreChNum = NumeratoreStr.Length
                    i = InStr(1, "1234567890", NumeratoreStr.Substring(NumeratoreChNum, 1))
                    If i = 0 Then GoTo ErroreXDocumento
                    NumeratoreChNum = NumeratoreChNum + 1
                Loop
                NumDCFRistampati = Convert.ToInt32(NumeratoreStr)
                ' Only 1 to 10 documents may be requested; anything else is logged with code 2.
                If NumDCFRistampati > 10 Or NumDCFRistampati < 1 Then
                    w = 2
                    GoTo ErroreXDocumento
                End If

                ' This "X/" exchange and its parsing match the first branch, but use codes 30 to
                ' 33.
                Trovato = False
                If CommType = 1 Then
                    Trovato = InviaUnoRS232("X/")
                Else
                    If CommType = 2 Then
                        Trovato = InviaUnoUDP("X/")
                    ElseIf CommType = 3 Then
                        Trovato = InviaUnoTCP("X/")
                    ElseIf CommType = 4 Then
                        Trovato = InviaUnoTCP_DCR("X/")
                    End If
                End If

                If Not Trovato Then
                    w = 30
                    GoTo ErroreXDocumento
                Else
                    'Legge il Totale del Numeratore 1 Non Chiuso
                    StrTmp = RitornaCom.Substring(0, 2)
                    If StrTmp = "00" Then
                        BufDati = RitornaCom.Substring(9)
                        i = InStr(1, BufDati, "/")
                        BufDati = BufDati.Substring(i)
                        i = InStr(1, BufDati, "/")
                        ChiusuraStr = BufDati.Substring(0, i - 1).Trim
                        Chiusura = Convert.ToInt32(ChiusuraStr)
                        ' The value read becomes the upper end of the range, and the lower end is
                        ' moved back by the requested count without going below 1. Example: reply
                        ' value 57 and count 3 give 55 to 57. Reply value 2 and count 5 give 1 to
                        ' 2.
                        NumeroStampaFinale = Chiusura
                        If NumDCFRistampati >= Chiusura Then
                            NumeroStampaIniziale = 1
                        Else
                            NumeroStampaIniziale = Chiusura - NumDCFRistampati + 1
                        End If
                        ' The count is recomputed from the clamped range, so in the second example
                        ' the log says 2, not 5.
                        NumDCFRistampati = (NumeroStampaFinale - NumeroStampaIniziale) + 1
                    Else
                        w = 31
                        GoTo ErroreXDocumento
                    End If


                    ' Unlike the single-document branch, the two bounds can differ here, so one
                    ' request covers the whole range.
                    StrTmp = "@/1/1//" + NumeroStampaIniziale.ToString.Trim + "/" + NumeroStampaFinale.ToString.Trim + "///1/"
                    'INVIO
                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    If Not Trovato Then
                        w = 32
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            ' Picks the singular or plural log wording from the recomputed count.
                            If NumDCFRistampati = 1 Then
                                If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Ultimo Scontrino eseguita con successo per comando " + BufCmd, "", 0)
                            Else
                                If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Ultimi " + NumDCFRistampati.ToString.Trim + " Scontrini eseguita con successo per comando " + BufCmd, "", 0)
                            End If
                        Else
                            w = 33
                            GoTo ErroreXDocumento
                        End If
                    End If
                End If
                Exit Sub
            End If

            'Comandi con Struttura Diversa per Fattura o Scontrino
            'REPRINT:FATTURA<NN>:DATA<DDMMAAAA>:  oppure  REPRINT:FATTURA<NN>:CHIUSURA<numchnum>:
            'Ristampa della fattura indicata stampata nella data o nella chiusura considerata
            'REPRINT:SCONTRINO<NN>:DATA<DDMMAAAA>:  oppure  REPRINT:SCONTRINO<NN>:CHIUSURA<numchnum>:
            'Ristampa del documento commerciale indicato stampato nella data o nella chiusura considerata
            'REPRINT:NOTACREDITO<NN>:DATA<DDMMAAAA>:  oppure  REPRINT:NOTACREDITO<NN>:CHIUSURA<numchnum>:
            'Ristampa della nota di credito indicata stampata nella data o nella chiusura considerata

            'REPRINT:FATTURA
            If BufCmd.Substring(0, 15).ToUpper = "REPRINT:FATTURA" Then
                ' "REPRINT:FATTURE:..." also starts with "REPRINT:FATTUR", but its fifteenth
                ' character differs, so it falls through to the range branch further down.
                ' Expected shape: "REPRINT:FATTURA<n>:DATA<DDMMAAAA>:" or
                ' "REPRINT:FATTURA<n>:CHIUSURA<c>:".
                w = 1
                BufDati = BufCmd.Substring(15)
                i = InStr(1, BufDati, ":")
                If i = 0 Then GoTo ErroreXDocumento
                ' The document number is the text between the prefix and the first colon. BufDati
                ' keeps what follows, which must start with the selector.
                NumeroFattStr1 = BufDati.Substring(0, i - 1)
                BufDati = BufDati.Substring(i)
                If NumeroFattStr1.Length = 0 Then GoTo ErroreXDocumento
                NumeratoreChNum = 0
                Do Until NumeratoreChNum = NumeroFattStr1.Length
                    i = InStr(1, "1234567890", NumeroFattStr1.Substring(NumeratoreChNum, 1))
                    If i = 0 Then GoTo ErroreXDocumento
                    NumeratoreChNum = NumeratoreChNum + 1
                Loop
                ' Leading zeros are allowed ("007" becomes 7). More than 19 digits overflow Int64
                ' and go through the Catch as a structure error.
                NumeroFatt = Convert.ToInt64(NumeroFattStr1)

                'Numero Fatture
                w = 3
                ' Zero is rejected with code 3, so the number sent is at least 1.
                If NumeroFatt = 0 Then GoTo ErroreXDocumento

                ' "DATA" is matched case-insensitively, but "CHIUSURA" below is not. If fewer than
                ' 4 characters remain, Substring throws and the Catch logs a structure error.
                If BufDati.Substring(0, 4).ToUpper = "DATA" Then
                    DataFiscaleStr = BufDati.Substring(4)
                    w = 4
                    ' Exactly 9 characters are required: 8 date characters plus the closing colon.
                    ' Any text after that colon also fails with code 4. The characters are not
                    ' checked to be digits here.
                    If DataFiscaleStr.Length <> 9 Then GoTo ErroreXDocumento
                    DataFiscaleStr = DataFiscaleStr.Substring(0, DataFiscaleStr.Length - 1)
                    ' Two forms are built from "DDMMAAAA": "DD/MM/AAAA" for the log and "DDMMAA"
                    ' (four-digit year cut to its last two digits) for the register.
                    DataFiscaleStr2 = DataFiscaleStr.Substring(0, 2) + "/" + DataFiscaleStr.Substring(2, 2) + "/" + DataFiscaleStr.Substring(4, 4)
                    DataFiscaleStr = DataFiscaleStr.Substring(0, 4) + DataFiscaleStr.Substring(6, 2)
                    ' The document number fills both number bounds and the short date fills both
                    ' date bounds. The first field after "@/" is 5 in this branch, with 0 and an
                    ' empty field before the numbers.
                    StrTmp = "@/5/0//" + NumeroFatt.ToString.Trim + "/" + NumeroFatt.ToString.Trim + "/" + DataFiscaleStr + "/" + DataFiscaleStr + "/1/"
                    ' In this branch NumDCFRistampati does not hold a document count. It only
                    ' records which selector was used (1 date, 2 closure) so the success log can
                    ' word itself.
                    NumDCFRistampati = 1
                Else
                    ' Case-sensitive, and throws into the Catch if fewer than 8 characters remain
                    ' after the document number.
                    If BufDati.Substring(0, 8) = "CHIUSURA" Then
                        NumeratoreStr = BufDati.Substring(8)
                        w = 5
                        i = InStr(1, NumeratoreStr, ":")
                        If i = 0 Then GoTo ErroreXDocumento
                        ' The closure number is trimmed, so surrounding spaces are allowed.
                        ' Non-digits make Convert.ToInt32 throw, and zero is accepted here, unlike
                        ' the FATTURE range branch.
                        NumeratoreStr = NumeratoreStr.Substring(0, i - 1).Trim
                        If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                        NumeratoreChNum = Convert.ToInt32(NumeratoreStr)

                        ' The closure number is placed in both closure bounds and the document
                        ' number in both number bounds, with the date fields left empty; the
                        ' leading field is 4 for this selector.
                        StrTmp = "@/4/" + NumeratoreChNum.ToString.Trim + "/" + NumeratoreChNum.ToString.Trim + "/" + NumeroFatt.ToString.Trim + "/" + NumeroFatt.ToString.Trim + "///1/"
                        NumDCFRistampati = 2
                    Else
                        w = 1
                        GoTo ErroreXDocumento
                    End If
                End If

                'INVIO
                Trovato = False
                ' Send and reply handling match the other branches. They share codes 32 and 33
                ' with "REPRINT:US<NN>", so the log message alone does not show which command
                ' failed.
                If CommType = 1 Then
                    Trovato = InviaUnoRS232(StrTmp)
                Else
                    If CommType = 2 Then
                        Trovato = InviaUnoUDP(StrTmp)
                    ElseIf CommType = 3 Then
                        Trovato = InviaUnoTCP(StrTmp)
                    ElseIf CommType = 4 Then
                        Trovato = InviaUnoTCP_DCR(StrTmp)
                    End If
                End If

                If Not Trovato Then
                    w = 32
                    GoTo ErroreXDocumento
                Else
                    StrTmp = RitornaCom.Substring(0, 2)
                    If StrTmp = "00" Then
                        ' The log wording depends on the selector flag; only the date path has a
                        ' value in DataFiscaleStr2.
                        If NumDCFRistampati = 1 Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Fattura numero " + NumeroFatt.ToString.Trim + " del giorno " + DataFiscaleStr2 + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Fattura numero " + NumeroFatt.ToString.Trim + " della Chiusura numero " + NumeratoreChNum.ToString.Trim + " eseguita con successo per comando " + BufCmd, "", 0)
                        End If
                    Else
                        w = 33
                        GoTo ErroreXDocumento
                    End If
                End If
                Exit Sub
            End If


            ' Same layout as the invoice branch. Here NumDCFRistampati holds the document number
            ' and NumeroDCFRistampati is the 1/2 selector flag; a zero number is logged with code
            ' 6.
            If BufCmd.Substring(0, 17).ToUpper = "REPRINT:SCONTRINO" Then
                '[DATA<DDMMAAAA>:CHIUSURA<numchnum>]
                w = 1
                BufDati = BufCmd.Substring(17)
                i = InStr(1, BufDati, ":")
                If i = 0 Then GoTo ErroreXDocumento
                NumeratoreStr = BufDati.Substring(0, i - 1)
                BufDati = BufDati.Substring(i)
                If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                NumeratoreChNum = 0
                Do Until NumeratoreChNum = NumeratoreStr.Length
                    i = InStr(1, "1234567890", NumeratoreStr.Substring(NumeratoreChNum, 1))
                    If i = 0 Then GoTo ErroreXDocumento
                    NumeratoreChNum = NumeratoreChNum + 1
                Loop
                ' The digit string is read as Int64 and then narrowed with CInt. A value above
                ' Int32.MaxValue throws OverflowException, which the Catch reports as a structure
                ' error.
                NumDCFRistampati = CInt(Convert.ToInt64(NumeratoreStr))

                'Numeratore
                w = 6
                If NumDCFRistampati = 0 Then GoTo ErroreXDocumento

                If BufDati.Substring(0, 4).ToUpper = "DATA" Then
                    DataFiscaleStr = BufDati.Substring(4)
                    w = 4
                    If DataFiscaleStr.Length <> 9 Then GoTo ErroreXDocumento
                    DataFiscaleStr = DataFiscaleStr.Substring(0, DataFiscaleStr.Length - 1)
                    DataFiscaleStr2 = DataFiscaleStr.Substring(0, 2) + "/" + DataFiscaleStr.Substring(2, 2) + "/" + DataFiscaleStr.Substring(4, 4)
                    DataFiscaleStr = DataFiscaleStr.Substring(0, 4) + DataFiscaleStr.Substring(6, 2)
                    ' Date selector for this document type: leading field 3, document number in
                    ' both bounds, short date in both date bounds.
                    StrTmp = "@/3/0//" + NumDCFRistampati.ToString.Trim + "/" + NumDCFRistampati.ToString.Trim + "/" + DataFiscaleStr + "/" + DataFiscaleStr + "/1/"
                    NumeroDCFRistampati = 1
                Else
                    If BufDati.Substring(0, 8) = "CHIUSURA" Then
                        NumeratoreStr = BufDati.Substring(8)
                        w = 5
                        i = InStr(1, NumeratoreStr, ":")
                        If i = 0 Then GoTo ErroreXDocumento
                        NumeratoreStr = NumeratoreStr.Substring(0, i - 1).Trim
                        If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                        NumeratoreChNum = Convert.ToInt32(NumeratoreStr)

                        ' Closure selector for this document type: leading field 2, closure number
                        ' and document number each repeated as lower and upper bound.
                        StrTmp = "@/2/" + NumeratoreChNum.ToString.Trim + "/" + NumeratoreChNum.ToString.Trim + "/" + NumDCFRistampati.ToString.Trim + "/" + NumDCFRistampati.ToString.Trim + "///1/"
                        NumeroDCFRistampati = 2
                    Else
                        w = 1
                        GoTo ErroreXDocumento
                    End If
                End If

                'INVIO
                Trovato = False
                If CommType = 1 Then
                    Trovato = InviaUnoRS232(StrTmp)
                Else
                    If CommType = 2 Then
                        Trovato = InviaUnoUDP(StrTmp)
                    ElseIf CommType = 3 Then
                        Trovato = InviaUnoTCP(StrTmp)
                    ElseIf CommType = 4 Then
                        Trovato = InviaUnoTCP_DCR(StrTmp)
                    End If
                End If

                If Not Trovato Then
                    w = 32
                    GoTo ErroreXDocumento
                Else
                    StrTmp = RitornaCom.Substring(0, 2)
                    If StrTmp = "00" Then
                        ' NumeroDCFRistampati, not NumDCFRistampati, selects the message, since
                        ' the latter is the document number in this branch.
                        If NumeroDCFRistampati = 1 Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Documento Fiscale numero " + NumDCFRistampati.ToString.Trim + " del giorno " + DataFiscaleStr2 + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Documento Fiscale numero " + NumDCFRistampati.ToString.Trim + " della Chiusura numero " + NumeratoreChNum.ToString.Trim + " eseguita con successo per comando " + BufCmd, "", 0)
                        End If
                    Else
                        w = 33
                        GoTo ErroreXDocumento
                    End If
                End If
                Exit Sub
            End If

            ' Same layout as the two branches above, with code 7 for a zero number and leading
            ' fields 7 (date) and 6 (closure).
            If BufCmd.Substring(0, 19).ToUpper = "REPRINT:NOTACREDITO" Then
                '[DATA<DDMMAAAA>:CHIUSURA<numchnum>]
                w = 1
                BufDati = BufCmd.Substring(19)
                i = InStr(1, BufDati, ":")
                If i = 0 Then GoTo ErroreXDocumento
                NumeratoreStr = BufDati.Substring(0, i - 1)
                BufDati = BufDati.Substring(i)
                If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                NumeratoreChNum = 0
                Do Until NumeratoreChNum = NumeratoreStr.Length
                    i = InStr(1, "1234567890", NumeratoreStr.Substring(NumeratoreChNum, 1))
                    If i = 0 Then GoTo ErroreXDocumento
                    NumeratoreChNum = NumeratoreChNum + 1
                Loop
                NumDCFRistampati = CInt(Convert.ToInt64(NumeratoreStr))

                'Numeratore
                w = 7
                If NumDCFRistampati = 0 Then GoTo ErroreXDocumento

                If BufDati.Substring(0, 4).ToUpper = "DATA" Then
                    DataFiscaleStr = BufDati.Substring(4)
                    w = 4
                    If DataFiscaleStr.Length <> 9 Then GoTo ErroreXDocumento
                    DataFiscaleStr = DataFiscaleStr.Substring(0, DataFiscaleStr.Length - 1)
                    DataFiscaleStr2 = DataFiscaleStr.Substring(0, 2) + "/" + DataFiscaleStr.Substring(2, 2) + "/" + DataFiscaleStr.Substring(4, 4)
                    DataFiscaleStr = DataFiscaleStr.Substring(0, 4) + DataFiscaleStr.Substring(6, 2)
                    ' Date selector for this document type: leading field 7, number in both
                    ' bounds, short date in both date bounds.
                    StrTmp = "@/7/0//" + NumDCFRistampati.ToString.Trim + "/" + NumDCFRistampati.ToString.Trim + "/" + DataFiscaleStr + "/" + DataFiscaleStr + "/1/"
                    NumeroDCFRistampati = 1
                Else
                    If BufDati.Substring(0, 8) = "CHIUSURA" Then
                        NumeratoreStr = BufDati.Substring(8)
                        w = 5
                        i = InStr(1, NumeratoreStr, ":")
                        If i = 0 Then GoTo ErroreXDocumento
                        NumeratoreStr = NumeratoreStr.Substring(0, i - 1).Trim
                        If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                        NumeratoreChNum = Convert.ToInt32(NumeratoreStr)

                        ' Closure selector for this document type: leading field 6, closure and
                        ' number each repeated as both bounds.
                        StrTmp = "@/6/" + NumeratoreChNum.ToString.Trim + "/" + NumeratoreChNum.ToString.Trim + "/" + NumDCFRistampati.ToString.Trim + "/" + NumDCFRistampati.ToString.Trim + "///1/"
                        NumeroDCFRistampati = 2
                    Else
                        w = 1
                        GoTo ErroreXDocumento
                    End If
                End If

                'INVIO
                Trovato = False
                If CommType = 1 Then
                    Trovato = InviaUnoRS232(StrTmp)
                Else
                    If CommType = 2 Then
                        Trovato = InviaUnoUDP(StrTmp)
                    ElseIf CommType = 3 Then
                        Trovato = InviaUnoTCP(StrTmp)
                    ElseIf CommType = 4 Then
                        Trovato = InviaUnoTCP_DCR(StrTmp)
                    End If
                End If

                If Not Trovato Then
                    w = 32
                    GoTo ErroreXDocumento
                Else
                    StrTmp = RitornaCom.Substring(0, 2)
                    If StrTmp = "00" Then
                        ' Selects the date or closure log wording from the flag set above.
                        If NumeroDCFRistampati = 1 Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Documento Fiscale numero " + NumDCFRistampati.ToString.Trim + " del giorno " + DataFiscaleStr2 + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Documento Fiscale numero " + NumDCFRistampati.ToString.Trim + " della Chiusura numero " + NumeratoreChNum.ToString.Trim + " eseguita con successo per comando " + BufCmd, "", 0)
                        End If
                    Else
                        w = 33
                        GoTo ErroreXDocumento
                    End If
                End If
                Exit Sub
            End If


            '###########################################################################################################


            'REPRINT:FATTURE:DATA<DDMMAAAA>:DATA<DDMMAAAA>
            'REPRINT:FATTURE:CHIUSURA<numchnum>
            If BufCmd.Substring(0, 16).ToUpper = "REPRINT:FATTURE:" Then
                ' Trovato is cleared before either path sends, so an unknown CommType counts as a
                ' send failure (code 32).
                Trovato = False
                w = 1
                ' The whole command is searched case-sensitively for "CHIUSURA". If it is not
                ' found, the command is handled as a date range, so a lowercase "chiusura" ends at
                ' the "DATA" check with code 1.
                i = BufCmd.IndexOf("CHIUSURA")
                If i = -1 Then
                    '**************************************************************
                    'REPRINT:FATTURE:DATA<DDMMAAAA>:DATA<DDMMAAAA>
                    Dim FatturaDal As String, FatturaAl As String
                    Dim DataFatt1 As String, DataFatt2 As String, DataFatt1KK As Long, DataFatt2KK As Long
                    w = 1
                    ' Unlike the single-document branches, "DATA" must be uppercase here, and each
                    ' date must end with its own colon.
                    BufDati = BufCmd.Substring(16)
                    If BufDati.Substring(0, 4) <> "DATA" Then GoTo ErroreXDocumento
                    BufDati = BufDati.Substring(4)
                    i = InStr(1, BufDati, ":")
                    If i = 0 Then GoTo ErroreXDocumento
                    DataFatt1 = BufDati.Substring(0, i - 1)
                    w = 4
                    ' Exactly 8 characters before the colon; the characters are not checked as
                    ' digits, so a non-digit only fails later in Convert.ToInt64 through the
                    ' Catch.
                    If DataFatt1.Length <> 8 Then GoTo ErroreXDocumento
                    FatturaDal = DataFatt1.Substring(0, 2) + "/" + DataFatt1.Substring(2, 2) + "/" + DataFatt1.Substring(4, 4)
                    DataFatt1 = DataFatt1.Substring(0, 4) + DataFatt1.Substring(6, 2)
                    ' Reorders the short "DDMMAA" form into "AAMMDD" and reads it as a number, so
                    ' plain numeric comparison follows calendar order. Example: day 05, month 03,
                    ' year 24 becomes 240305.
                    DataFatt1KK = Convert.ToInt64(DataFatt1.Substring(4, 2) + DataFatt1.Substring(2, 2) + DataFatt1.Substring(0, 2))

                    ' InStr gave a 1-based position, so Substring(i) starts just after the first
                    ' date's colon, where the second "DATA" must begin.
                    BufDati = BufDati.Substring(i)
                    w = 1
                    If BufDati.Substring(0, 4) <> "DATA" Then GoTo ErroreXDocumento
                    BufDati = BufDati.Substring(4)
                    i = InStr(1, BufDati, ":")
                    If i = 0 Then GoTo ErroreXDocumento
                    DataFatt2 = BufDati.Substring(0, i - 1)
                    w = 4
                    If DataFatt2.Length <> 8 Then GoTo ErroreXDocumento
                    FatturaAl = DataFatt2.Substring(0, 2) + "/" + DataFatt2.Substring(2, 2) + "/" + DataFatt2.Substring(4, 4)
                    DataFatt2 = DataFatt2.Substring(0, 4) + DataFatt2.Substring(6, 2)
                    DataFatt2KK = Convert.ToInt64(DataFatt2.Substring(4, 2) + DataFatt2.Substring(2, 2) + DataFatt2.Substring(0, 2))

                    w = 8
                    ' A start date equal to the end date is accepted; only a start after the end
                    ' is rejected with code 8.
                    If DataFatt1KK > DataFatt2KK Then GoTo ErroreXDocumento
                    ' The number fields stay empty and the two short dates give the range, so
                    ' every document in those dates is requested at once.
                    StrTmp = "@/5/0////" + DataFatt1 + "/" + DataFatt2 + "/1/"
                    'INVIO
                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    If Not Trovato Then
                        w = 32
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Fatture dalla Data " + FatturaDal + "alla Data " + FatturaAl + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            w = 33
                            GoTo ErroreXDocumento
                        End If
                    End If
                    '**************************************************************

                Else
                    '**************************************************************
                    'REPRINT:FATTURE:CHIUSURA<numchnum>
                    BufDati = BufCmd.Substring(24)
                    ' Offset 24 is the length of "REPRINT:FATTURE:CHIUSURA", so the keyword must
                    ' follow the prefix directly. IndexOf is 0-based, so Substring(0, i) needs no
                    ' "- 1", unlike the InStr cuts above.
                    i = BufDati.IndexOf(":")
                    If i = -1 Then GoTo ErroreXDocumento
                    w = 5
                    NumeratoreStr = BufDati.Substring(0, i)
                    If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                    NumeratoreChNum = Convert.ToInt32(NumeratoreStr)
                    ' Zero is rejected with code 5; a non-numeric value throws and becomes code 1
                    ' through the Catch.
                    If NumeratoreChNum = 0 Then GoTo ErroreXDocumento
                    ' Only the closure bounds are filled; the number and date fields are empty, so
                    ' the whole closure is requested.
                    StrTmp = "@/4/" + NumeratoreChNum.ToString.Trim + "/" + NumeratoreChNum.ToString.Trim + "/////1/"
                    'INVIO

                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    If Not Trovato Then
                        w = 32
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Fatture per Chiusura " + NumeratoreChNum.ToString.Trim + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            w = 33
                            GoTo ErroreXDocumento
                        End If
                    End If
                    '**************************************************************
                End If
                Exit Sub
            End If

            'REPRINT:SCONTRINI:DATA<DDMMAAAA>:DATA<DDMMAAAA>
            'REPRINT:SCONTRINI:CHIUSURA<numchnum>
            If BufCmd.Substring(0, 18).ToUpper = "REPRINT:SCONTRINI:" Then
                ' Mirrors the FATTURE range branch step by step; only the prefix length and the
                ' leading request field differ.
                Trovato = False
                w = 1
                i = BufCmd.IndexOf("CHIUSURA")
                If i = -1 Then
                    '**************************************************************
                    'REPRINT:SCONTRINI:DATA<DDMMAAAA>:DATA<DDMMAAAA>
                    Dim DataFatt1 As String, DataFatt2 As String, DataFatt1KK As Long, DataFatt2KK As Long, FatturaDal As String, FatturaAl As String
                    w = 1
                    ' Offset 18 is the length of "REPRINT:SCONTRINI:"; the rest must start with
                    ' uppercase "DATA".
                    BufDati = BufCmd.Substring(18)
                    If BufDati.Substring(0, 4) <> "DATA" Then GoTo ErroreXDocumento
                    BufDati = BufDati.Substring(4)
                    i = InStr(1, BufDati, ":")
                    If i = 0 Then GoTo ErroreXDocumento
                    DataFatt1 = BufDati.Substring(0, i - 1)
                    w = 4
                    If DataFatt1.Length <> 8 Then GoTo ErroreXDocumento
                    FatturaDal = DataFatt1.Substring(0, 2) + "/" + DataFatt1.Substring(2, 2) + "/" + DataFatt1.Substring(4, 4)
                    DataFatt1 = DataFatt1.Substring(0, 4) + DataFatt1.Substring(6, 2)
                    ' Same "AAMMDD" ordering key as in the invoice range branch.
                    DataFatt1KK = Convert.ToInt64(DataFatt1.Substring(4, 2) + DataFatt1.Substring(2, 2) + DataFatt1.Substring(0, 2))

                    BufDati = BufDati.Substring(i)
                    w = 1
                    If BufDati.Substring(0, 4) <> "DATA" Then GoTo ErroreXDocumento
                    BufDati = BufDati.Substring(4)
                    i = InStr(1, BufDati, ":")
                    If i = 0 Then GoTo ErroreXDocumento
                    DataFatt2 = BufDati.Substring(0, i - 1)
                    w = 4
                    If DataFatt2.Length <> 8 Then GoTo ErroreXDocumento
                    FatturaAl = DataFatt2.Substring(0, 2) + "/" + DataFatt2.Substring(2, 2) + "/" + DataFatt2.Substring(4, 4)
                    DataFatt2 = DataFatt2.Substring(0, 4) + DataFatt2.Substring(6, 2)
                    DataFatt2KK = Convert.ToInt64(DataFatt2.Substring(4, 2) + DataFatt2.Substring(2, 2) + DataFatt2.Substring(0, 2))

                    w = 8
                    If DataFatt1KK > DataFatt2KK Then GoTo ErroreXDocumento
                    ' Date range request with leading field 3 and empty number fields, as in the
                    ' single-document date selector for this type.
                    StrTmp = "@/3/0////" + DataFatt1 + "/" + DataFatt2 + "/1/"
                    'INVIO
                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    If Not Trovato Then
                        w = 32
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Fatture dalla Data " + FatturaDal + "alla Data " + FatturaAl + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            w = 33
                            GoTo ErroreXDocumento
                        End If
                    End If
                    '**************************************************************

                Else
                    '**************************************************************
                    'REPRINT:SCONTRINI:CHIUSURA<numchnum>
                    BufDati = BufCmd.Substring(26)
                    ' BufDati was cut at offset 26, the length of "REPRINT:SCONTRINI:CHIUSURA", so
                    ' it starts right after the keyword. The closure number must then end with a
                    ' colon, or the command fails with code 1.
                    i = BufDati.IndexOf(":")
                    If i = -1 Then GoTo ErroreXDocumento
                    w = 5
                    NumeratoreStr = BufDati.Substring(0, i)
                    If NumeratoreStr.Length = 0 Then GoTo ErroreXDocumento
                    NumeratoreChNum = Convert.ToInt32(NumeratoreStr)
                    If NumeratoreChNum = 0 Then GoTo ErroreXDocumento
                    ' The closure selector uses leading field 2, with only the closure bounds
                    ' filled.
                    StrTmp = "@/2/" + NumeratoreChNum.ToString.Trim + "/" + NumeratoreChNum.ToString.Trim + "/////1/"
                    'INVIO
                    If CommType = 1 Then
                        Trovato = InviaUnoRS232(StrTmp)
                    Else
                        If CommType = 2 Then
                            Trovato = InviaUnoUDP(StrTmp)
                        ElseIf CommType = 3 Then
                            Trovato = InviaUnoTCP(StrTmp)
                        ElseIf CommType = 4 Then
                            Trovato = InviaUnoTCP_DCR(StrTmp)
                        End If
                    End If

                    If Not Trovato Then
                        w = 32
                        GoTo ErroreXDocumento
                    Else
                        StrTmp = RitornaCom.Substring(0, 2)
                        If StrTmp = "00" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Ristampa Fatture per Chiusura " + NumeratoreChNum.ToString.Trim + " eseguita con successo per comando " + BufCmd, "", 0)
                        Else
                            w = 33
                            GoTo ErroreXDocumento
                        End If
                    End If
                    '**************************************************************
                End If
                Exit Sub
            End If


        Catch excp As Exception
            ' Every exception becomes a structure error, whatever step raised it, and control then
            ' falls through to the label.
            w = 1
        End Try

' Reached by GoTo, after the Catch, or by leaving the Try when no prefix matched. In the last case
' w is still 0 and no message is written.
ErroreXDocumento:

        ' Codes 1 to 8 describe bad command text. The 10s, 20s and 30s describe transport or reply
        ' failures: units digit 0 or 2 means a failed send, 1 or 3 an error reply.
        If w = 1 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Struttura Errata Comando " + BufCmd, "", 0)
        ElseIf w = 2 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Numero Scontrini errato in Comando " + BufCmd, "", 0)
        ElseIf w = 3 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Numero Fattura errato in Comando " + BufCmd, "", 0)
        ElseIf w = 4 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Struttura Data errata (GGMMAAAA) in Comando " + BufCmd, "", 0)
        ElseIf w = 5 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Numero Chiusura Giornaliera errato in Comando " + BufCmd, "", 0)
        ElseIf w = 6 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Numero Documento Fiscale errato in Comando " + BufCmd, "", 0)
        ElseIf w = 7 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Numero Scontrino Nota di Credito errato in Comando " + BufCmd, "", 0)
        ElseIf w = 8 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Data finale minore della Data iniziale in Comando " + BufCmd, "", 0)
        ElseIf w = 10 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore nell'invio Comando X/ per Comando " + BufCmd, "", 0)
        ElseIf w = 11 Then
            ' StrTmp still holds the two-character reply code read just before the jump, so the
            ' message shows what the register returned.
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Risposta Errore " + StrTmp + " nell'invio Comando X/ per Comando " + BufCmd, "", 0)
        ElseIf w = 12 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore nell'invio Comando @/ per Comando " + BufCmd, "", 0)
        ElseIf w = 13 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Risposta Errore " + StrTmp + " nell'invio Comando @/ per Comando " + BufCmd, "", 0)
        ElseIf w = 20 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore nell'invio Comando X/ per Comando " + BufCmd, "", 0)
        ElseIf w = 21 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Risposta Errore " + StrTmp + " nell'invio Comando X/ per Comando " + BufCmd, "", 0)
        ElseIf w = 22 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore nell'invio Comando @/ per Comando " + BufCmd, "", 0)
        ElseIf w = 23 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Risposta Errore " + StrTmp + " nell'invio Comando @/ per Comando " + BufCmd, "", 0)
        ElseIf w = 30 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore nell'invio Comando X/ per Comando " + BufCmd, "", 0)
        ElseIf w = 31 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Risposta Errore " + StrTmp + " nell'invio Comando X/ per Comando " + BufCmd, "", 0)
        ElseIf w = 32 Then
            ' Code 32 is shared by "REPRINT:US<NN>" and all the single-document and range
            ' branches; 33 is shared the same way for error replies.
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore nell'invio Comando @/ per Comando " + BufCmd, "", 0)
        ElseIf w = 33 Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     Risposta Errore " + StrTmp + " nell'invio Comando @/ per Comando " + BufCmd, "", 0)
        End If

    End Sub

End Class
