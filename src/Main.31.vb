Imports System.IO
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles a READINFO command: it checks the command text, queries the printer over the link
    ''' chosen by CommType, and writes the collected values as TXT or XML to the path given in the
    ''' command. Any failure sets a numeric code in Protocollo and jumps to ImpostoErrore. That
    ''' block writes a message for the code to READINFO_ERROR.TXT instead of producing the output
    ''' file.
    ''' </summary>
    Private Sub FornisciInfo(ByVal BufCmd As String)
        ' The first 9 characters of BufCmd are skipped, and what follows must have the form
        ' "<C|F|S>;<full path>;". For example "F;C:\out\info.xml;" gives LetturaDa "F" and
        ' FilePath "C:\out\info.xml".
        Dim StrBufCmd As String = BufCmd.Substring(9)
        Dim StrTmp As String = ""
        Dim StrUnderTmp As String = ""
        Dim StrFileNameApp As String = ""
        Dim StrFileExt As String = ""
        Dim StrFilePath As String = ""
        Dim TipoFileXMLoTXT As Integer = 0
        Dim BufTmpLinea As String = ""
        Dim PrimaPos As Integer = 0
        Dim a As Integer = 0
        Dim b As Integer = 0
        Dim Protocollo As Integer = 0
        Dim DBArr(17) As String
        Dim BufStatoPaper As String = ""
        Dim BufCodAbi As String = ""
        Dim TmpStr As String = ""
        Dim LetturaDa As String = ""
        Dim FileNameTemp As String = ""
        Dim FilePath As String = ""
        Dim FilePathErrors As String = ""


        ' The error file is removed at the start of every call. Afterwards it exists only if this
        ' call failed, so a caller can look at it to tell success from failure. A failed delete is
        ' ignored.
        FilePathErrors = Path.Combine(CartellaLOG, "READINFO_ERROR.TXT")
        Try
            If File.Exists(FilePathErrors) Then
                File.Delete(FilePathErrors)
            End If
        Catch ex As Exception
        End Try

        ' Fewer than two characters, or no ';' as the second character, counts as a malformed
        ' command (code 1).
        If StrBufCmd.Length < 2 OrElse StrBufCmd.Substring(1, 1) <> ";" Then Protocollo = 1 : GoTo ImpostoErrore
        If StrBufCmd.Substring(0, 1).ToUpper <> "C" And StrBufCmd.Substring(0, 1).ToUpper <> "F" And StrBufCmd.Substring(0, 1).ToUpper <> "S" Then Protocollo = 1 : GoTo ImpostoErrore
        ' LetturaDa chooses which fields are gathered and written later. "C" writes a short set,
        ' "S" skips the DF query and the XML file count, and "F" writes everything.
        LetturaDa = StrBufCmd.Substring(0, 1).ToUpper
        StrBufCmd = StrBufCmd.Substring(2)

        ' The path runs up to the next ';', so a command with no second ';' is rejected even if a
        ' path is present.
        PrimaPos = StrBufCmd.IndexOf(";")
        If PrimaPos = -1 Then Protocollo = 1 : GoTo ImpostoErrore

        FilePath = StrBufCmd.Substring(0, PrimaPos).Trim
        If FilePath.Length = 0 Then Protocollo = 1 : GoTo ImpostoErrore
        ' The path must contain a backslash, so a bare file name is rejected.
        ' Path.GetDirectoryName must also return a non-empty directory.
        PrimaPos = FilePath.IndexOf("\")
        If PrimaPos = -1 Then Protocollo = 1 : GoTo ImpostoErrore
        StrFilePath = Path.GetDirectoryName(FilePath)
        If StrFilePath.Length = 0 Then Protocollo = 1 : GoTo ImpostoErrore

        ' A directory that is missing or cannot be checked gives code 2. Only the directory is
        ' checked, because the file itself is created by this method.
        Try
            If Not Directory.Exists(StrFilePath) Then
                Protocollo = 2
            End If
        Catch ex As Exception
            Protocollo = 2
        End Try
        If Protocollo = 2 Then GoTo ImpostoErrore
        ' A path that ends in a backslash has an empty file name and gives code 3.
        FileNameTemp = Path.GetFileName(FilePath)
        If FileNameTemp.Length = 0 Then Protocollo = 3 : GoTo ImpostoErrore

        ' The temporary name keeps the base name and swaps the extension. For example "info.xml"
        ' becomes "info.tmp" in the same directory, and it is renamed to the real name at the end.
        StrFileNameApp = Path.GetFileNameWithoutExtension(FilePath)
        StrFileNameApp += ".tmp"
        ' The extension is compared in upper case, so ".xml", ".Xml" and ".XML" are all accepted.
        ' Any other extension gives code 4.
        StrFileExt = Path.GetExtension(FilePath).ToUpper
        If StrFileExt <> ".TXT" And StrFileExt <> ".XML" Then
            Protocollo = 4 : GoTo ImpostoErrore
        End If

        ' Any old output file is deleted before the printer is queried. After a later failure no
        ' stale result is left at the path, and the final Rename does not meet an existing file.
        Try
            If File.Exists(FilePath) Then
                File.Delete(FilePath)
            End If
        Catch ex As Exception
        End Try

        ' TipoFileXMLoTXT is 0 for TXT and 1 for XML. Only the output-building step at Costruisco
        ' reads it.
        TipoFileXMLoTXT = 0
        If StrFileExt = ".XML" Then
            TipoFileXMLoTXT = 1
        End If

        ' Every slot is blanked first, so slots that a mode never fills come out as empty text.
        For a = 0 To 17 Step 1
            DBArr(a) = ""
        Next


        StrTmp = ""

        ' DBArr layout, as the output labels show: 0 model, 1 serial, 2 activation date, 3
        ' firmware, 4 status, 5–7 sent, pending and exported XML files, 8–11 DFGE number, end
        ' date, days left and usage, 12–15 fiscal memory state, total, next and remaining resets,
        ' 16 last fiscal receipt, 17 program version.
        DBArr(0) = Modello
        DBArr(1) = Matricola
        DBArr(2) = DataAttivazioneMF_RT
        DBArr(3) = VersioneFW
        DBArr(4) = StatoStampanteMF_RT
        DBArr(17) = cVersione

        ' InviaUnoOK stays False when CommType is not 1 to 4. In that case every query below ends
        ' with code 5.
        Dim InviaUnoOK As Boolean = False
        BufTmpLinea = ""
        BufStatoPaper = ""

        ' In mode "S" the ",/7/" query is skipped and slots 8–11 stay empty.
        If LetturaDa = "S" Then
            DBArr(8) = ""
            DBArr(9) = ""
            DBArr(10) = ""
            DBArr(11) = ""

            GoTo ElaboroRuolo
        End If

        'info prelevate da MF o RT

        'lettura modello stampante
RileggoStato:
        ' Only models whose name contains one of these substrings (checked case-insensitively) are
        ' sent ",/7/". Every other model leaves slots 8–11 empty and goes on to the "i/" query.
        If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RT21") Or Modello.ToUpper.Contains("RT22") Or Modello.ToUpper.Contains("RT40") Or Modello.ToUpper.Contains("RTW800") Then
            ' CommType picks the transport for the same command text: 1 serial, 2 UDP, 3 TCP, 4
            ' the TCP_DCR variant. The reply is then read from RitornaCom.
            If CommType = 1 Then
                InviaUnoOK = InviaUnoRS232(",/7/")
            ElseIf CommType = 2 Then
                InviaUnoOK = InviaUnoUDP(",/7/")
            ElseIf CommType = 3 Then
                InviaUnoOK = InviaUnoTCP(",/7/")
            ElseIf CommType = 4 Then
                InviaUnoOK = InviaUnoTCP_DCR(",/7/")
            End If
            ' A send that reports failure stops the whole operation with code 5. No retry is made
            ' here.
            If InviaUnoOK = False Then Protocollo = 5 : GoTo ImpostoErrore
            BufTmpLinea = RitornaCom
            ' Every reply handled in this method begins with a two-character status. Data fields
            ' start at index 9 and are separated by '/'.
            BufStatoPaper = BufTmpLinea.Substring(0, 2)
            'PAPER STATUS
            If BufStatoPaper = "00" Then GoTo PaperOK
            ' Status "00" goes on to parsing. "1A" waits 50 ms and sends the same query again,
            ' with no limit on the number of retries. Any other status is sorted into an error
            ' code.
            If BufStatoPaper <> "1A" Then
                GoTo StatoDiversoDaOK
            Else
                Thread.Sleep(50)
                GoTo RileggoStato
            End If
StatoDiversoDaOK:
            ' The three known statuses give codes 6, 7 and 8, whose messages mention out of paper,
            ' open cover and disconnected display. Any other status goes through DammiPostaction
            ' and ends with code 9.
            If BufStatoPaper = cPaperEnd Then Protocollo = 6 : GoTo ImpostoErrore
            If BufStatoPaper = cSpoOpen Then Protocollo = 7 : GoTo ImpostoErrore
            If BufStatoPaper = cDispNok Then Protocollo = 8 : GoTo ImpostoErrore
            ' The code-9 message at ImpostoErrore includes PostActionError.
            DammiPostaction(BufStatoPaper)
            Protocollo = 9
            GoTo ImpostoErrore
PaperOK:
            Dim BufOUTinfo As String = ""
            Dim BufOUTinfo1 As String = ""
            Dim BufOUTinfo2var As String = ""
            TmpStr = ""
            Dim QTotFiles As Long = 0
            Dim FolderFiles As String = ""
            Dim LetturaEvento As String = ""
            Dim ddiff As Long = 0

            ' Field walk: InStr is 1-based, so Substring(0, PrimaPos - 1) takes the text before
            ' the '/' and Substring(PrimaPos) drops the text up to and including it. For example
            ' "AB/CD/" gives "AB" and leaves "CD/".
            BufTmpLinea = BufTmpLinea.Substring(9)
            ' The fields used here are: first to DBArr(8), second as the divisor QTot, fourth as
            ' QTotFiles, sixth as the DDMMYY date. The third and fifth are read but not placed in
            ' DBArr.
            PrimaPos = InStr(1, BufTmpLinea, "/")
            BufOUTinfo = BufTmpLinea.Substring(0, PrimaPos - 1).Trim      'Modello
            BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
            PrimaPos = InStr(1, BufTmpLinea, "/")
            BufOUTinfo1 = BufTmpLinea.Substring(0, PrimaPos - 1).Trim      'Versione
            BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
            PrimaPos = InStr(1, BufTmpLinea, "/")
            BufOUTinfo2var = BufTmpLinea.Substring(0, PrimaPos - 1).Trim    'Casa
            BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
            PrimaPos = InStr(1, BufTmpLinea, "/")
            TmpStr = BufTmpLinea.Substring(0, PrimaPos - 1).Trim        'Memoria Occupata
            QTotFiles = 0
            ' An empty fourth field counts as 0 used. A non-empty one must be an integer.
            If TmpStr.Length > 0 Then QTotFiles = Convert.ToInt64(TmpStr)
            BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
            PrimaPos = InStr(1, BufTmpLinea, "/")
            FolderFiles = BufTmpLinea.Substring(0, PrimaPos - 1).Trim       'Num DF 
            BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
            PrimaPos = InStr(1, BufTmpLinea, "/")
            TmpStr = BufTmpLinea.Substring(0, PrimaPos - 1).Trim         'Data Inizio

            ' The six-digit date is rebuilt as DD/MM/20YY. For example "311225" becomes
            ' "31/12/2025".
            Dim BufArr(4) As String
            BufArr(0) = TmpStr.Substring(0, 2)
            BufArr(1) = "/"
            BufArr(2) = TmpStr.Substring(2, 2)
            BufArr(3) = "/20"
            BufArr(4) = TmpStr.Substring(4, 2)

            LetturaEvento = String.Concat(BufArr)

            'DATA FINE DF....giorni rimanenti
            Dim oggi As Date
            Dim inizio As Date

            ' CDate reads the rebuilt text using the current culture's date order.
            oggi = Date.Now
            inizio = CDate(LetturaEvento)
            ' The result is the signed count of days from now to that date. For example, five days
            ' before 31/12/2025 it gives 5, and after that date it is negative.
            ddiff = DateDiff(DateInterval.Day, oggi, inizio)

            ' DBArr(9) keeps the rebuilt date string, not the parsed Date.
            DBArr(8) = BufOUTinfo
            DBArr(9) = LetturaEvento
            DBArr(10) = ddiff.ToString.Trim
            Dim QTot As Double
            ' The second field must parse as a number, because it is the denominator of the
            ' percentage.
            QTot = Convert.ToDouble(BufOUTinfo1)
            Dim Perc As Double
            ' The value stored is the free share. For example 250 used of 1000 gives 25, then 100
            ' - 25 = 75, which is written as "75.00%".
            Perc = (QTotFiles * 100) / QTot
            Perc = 100 - Perc
            Perc = Math.Round(Perc, 2, MidpointRounding.AwayFromZero)
            ' The comma is replaced so that the decimal separator is always '.', even when the
            ' current culture formats decimals with a comma.
            Dim StrPerc As String = Perc.ToString("#0.00").Trim.Replace(",", ".")
            DBArr(11) = StrPerc & "%"
            GoTo ElaboroRuolo
        Else
            DBArr(8) = ""
            DBArr(9) = ""
            DBArr(10) = ""
            DBArr(11) = ""
        End If

' Every mode, including "S", sends "i/". Characters 3–4 of the reply are stored in BufCodAbi, but
' this block does not use them.
ElaboroRuolo:
        If CommType = 1 Then
            InviaUnoOK = InviaUnoRS232("i" & "/")
        ElseIf CommType = 2 Then
            InviaUnoOK = InviaUnoUDP("i" & "/")
        ElseIf CommType = 3 Then
            InviaUnoOK = InviaUnoTCP("i" & "/")
        ElseIf CommType = 4 Then
            InviaUnoOK = InviaUnoTCP_DCR("i" & "/")
        End If
        If InviaUnoOK = False Then Protocollo = 5 : GoTo ImpostoErrore
        BufTmpLinea = RitornaCom

        BufStatoPaper = BufTmpLinea.Substring(0, 2)

        BufCodAbi = BufTmpLinea.Substring(3, 2)

        'PAPER STATUS
        If BufStatoPaper = "00" Then GoTo PaperOK1
        ' Busy status "1A" sends "i/" again after 50 ms. This loop is separate from the one for
        ' ",/7/".
        If BufStatoPaper <> "1A" Then
            GoTo StatoDiversoDaOK1
        Else
            Thread.Sleep(50)
            GoTo ElaboroRuolo
        End If
StatoDiversoDaOK1:
        If BufStatoPaper = cPaperEnd Then Protocollo = 6 : GoTo ImpostoErrore
        If BufStatoPaper = cSpoOpen Then Protocollo = 7 : GoTo ImpostoErrore
        If BufStatoPaper = cDispNok Then Protocollo = 8 : GoTo ImpostoErrore
        ' Status "30" is handled only here. It gives code 10, whose message reports the fiscal
        ' memory as not connected, and the operation is abandoned.
        If BufStatoPaper = "30" Then
            DBArr(12) = "NON COLLEGATA"
            DBArr(13) = ""
            DBArr(14) = ""
            DBArr(15) = ""
            Protocollo = 10 : GoTo ImpostoErrore
        Else
            DammiPostaction(BufStatoPaper)
            Protocollo = 9
            GoTo ImpostoErrore
        End If
PaperOK1:
        Dim XX2 As String = ""
        'Numero fiscalizzazioni
        BufTmpLinea = BufTmpLinea.Substring(9)
        ' The first two fields after index 9 are skipped. The third is the count a, which must be
        ' an integer.
        PrimaPos = InStr(1, BufTmpLinea, "/")
        BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
        PrimaPos = InStr(1, BufTmpLinea, "/")
        BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
        PrimaPos = InStr(1, BufTmpLinea, "/")
        XX2 = BufTmpLinea.Substring(0, PrimaPos - 1).Trim     'Numero Fiscalizzazioni
        ' The variable a, used earlier as a loop index, now holds this count. It is also the
        ' starting index for the "z" queries further down.
        a = Convert.ToInt32(XX2)
        Dim MFstat As Int64 = 0
        ' A count of 0 gives the "NON FISCALIZZATA" state. Otherwise the remaining value is 2200 -
        ' a. For example a = 15 gives "15 DI 2200", next reset 16 and remaining 2185.
        If a = 0 Then
            MFstat = 2200
            DBArr(12) = "NON FISCALIZZATA"
        Else
            MFstat = (2200 - a)
            DBArr(12) = "FISCALIZZATA"
        End If

        DBArr(13) = a.ToString.Trim & " DI 2200"
        DBArr(14) = (a + 1).ToString.Trim                   'Prossimo Azzeramento
        DBArr(15) = MFstat.ToString.Trim

' "X/" is sent in every mode. Characters 6–7 of its reply are taken as a hex byte before the
' status is checked.
RileggoStato2:
        If CommType = 1 Then
            InviaUnoOK = InviaUnoRS232("X" & "/")
        ElseIf CommType = 2 Then
            InviaUnoOK = InviaUnoUDP("X" & "/")
        ElseIf CommType = 3 Then
            InviaUnoOK = InviaUnoTCP("X" & "/")
        ElseIf CommType = 4 Then
            InviaUnoOK = InviaUnoTCP_DCR("X" & "/")
        End If
        If InviaUnoOK = False Then Protocollo = 5 : GoTo ImpostoErrore
        BufTmpLinea = RitornaCom

        BufStatoPaper = BufTmpLinea.Substring(0, 2)

        BufCodAbi = BufTmpLinea.Substring(3, 2)
        Dim BufCodRistorante As String = BufTmpLinea.Substring(6, 2)

        'PAPER STATUS
        If BufStatoPaper = "00" Then GoTo PaperOK2
        If BufStatoPaper <> "1A" Then
            GoTo StatoDiversoDaOK2
        Else
            Thread.Sleep(50)
            GoTo RileggoStato2
        End If
StatoDiversoDaOK2:
        If BufStatoPaper = cPaperEnd Then Protocollo = 6 : GoTo ImpostoErrore
        If BufStatoPaper = cSpoOpen Then Protocollo = 7 : GoTo ImpostoErrore
        If BufStatoPaper = cDispNok Then Protocollo = 8 : GoTo ImpostoErrore
        DammiPostaction(BufStatoPaper)
        Protocollo = 9
        GoTo ImpostoErrore
PaperOK2:
        b = 0
        Dim XX3 As String = ""

        ' Only the second field after index 9 is used. An empty field leaves b at 0.
        BufTmpLinea = BufTmpLinea.Substring(9)
        PrimaPos = InStr(1, BufTmpLinea, "/")
        BufTmpLinea = BufTmpLinea.Substring(PrimaPos)
        PrimaPos = InStr(1, BufTmpLinea, "/")
        XX3 = BufTmpLinea.Substring(0, PrimaPos - 1).Trim     'Scontrini Residui
        If XX3.Length > 0 Then
            b = Convert.ToInt32(XX3)
        End If
        Dim intA As Integer = 0
        ' The two characters are read as hexadecimal. The subtractions below remove bits 7 down to
        ' 2 one at a time, which leaves only bits 1 and 0 (a value from 0 to 3).
        intA = Convert.ToInt32(BufCodRistorante, 16)


        If intA >= 128 Then               'STAMPANTE CON AZZERAMENTO AUTOMATICO DISABILITATO
            intA = intA - 128
        End If
        If intA >= 64 Then
            intA = intA - 64
        End If
        If intA >= 32 Then
            intA = intA - 32
        End If
        If intA >= 16 Then
            intA = intA - 16
        End If
        If intA >= 8 Then
            intA = intA - 8
        End If
        If intA >= 4 Then
            intA = intA - 4
        End If
        ' A result below 2 means bit 1 is clear, and the receipt value is then forced to 0. For
        ' example "C6" (198) becomes 70, 6, then 2, so b is kept. "05" becomes 1, so b becomes 0.
        If intA < 2 Then
            b = 0
        End If

        DBArr(16) = b.ToString.Trim     'Ultimo scontrino fiscale

        ' Mode "S" writes zeros for the XML file counts and goes straight to building the output.
        If LetturaDa = "S" Then
            DBArr(5) = "0"
            DBArr(6) = "0"
            DBArr(7) = "0"

            GoTo Costruisco
        End If


        ' The XML files are counted only when RTstatoMFoRT, compared case-insensitively, is "MOD.
        ' TELEMATICA". Otherwise the three counts are "0".
        If RTstatoMFoRT.ToUpper = "MOD. TELEMATICA" Then
            ' The count a from the "i/" reply sets the first index to query. The loop counts down
            ' from it.
            Dim FileLeftInRt As Integer = a
            Dim FileXMLinviatiInSDHC As Integer = 0
            Dim FileXMLpendentiInSDHC As Integer = 0
            Dim FileXMLesportatiInSDHC As Integer = 0
            Dim Closecom As Boolean = True
            Dim ComandoQs As String = ""
            Dim ArrReadSDHC() As String
            Dim QuantiLetti As Integer = 0
            ' Each pass sends "z/<n>//3/" for the current n. The loop ends when n reaches 0, when
            ' field 0 of a reply is "0", or when the read limit is reached.
            Do While Closecom = True

                If FileLeftInRt > 0 Then

                    ' For example a = 12 in mode "F" sends n = 12 down to 3. That is ten
                    ' successful replies, and then the limit stops the loop.
                    ComandoQs = "z" & "/" & FileLeftInRt.ToString.Trim & "//3/"

                    If CommType = 1 Then
                        InviaUnoOK = InviaUnoRS232(ComandoQs)
                    ElseIf CommType = 2 Then
                        InviaUnoOK = InviaUnoUDP(ComandoQs)
                    ElseIf CommType = 3 Then
                        InviaUnoOK = InviaUnoTCP(ComandoQs)
                    ElseIf CommType = 4 Then
                        InviaUnoOK = InviaUnoTCP_DCR(ComandoQs)
                    End If
                    ' A failed send leaves the loop and ends the operation with code 5.
                    If InviaUnoOK = False Then Protocollo = 5 : GoTo ImpostoErrore
                    BufTmpLinea = RitornaCom

                    BufStatoPaper = BufTmpLinea.Substring(0, 2)

                    BufCodAbi = BufTmpLinea.Substring(3, 2)

                    ' In this reply the fields start at index 9, so index 0 of the split array is
                    ' the first field after that offset.
                    BufTmpLinea = BufTmpLinea.Substring(9)
                    If BufStatoPaper = "00" Then
                        ReDim ArrReadSDHC(5)
                        ' Split replaces the array, so its length is the number of '/'-separated
                        ' fields in the reply.
                        ArrReadSDHC = BufTmpLinea.Split("/"c)
                        If ArrReadSDHC(0) = "0" Then
                            Closecom = False
                        Else
                            ' Field 2 puts the file into one group: "0" sent, "1" pending, "2"
                            ' exported. Any other value still counts as a read but adds to no
                            ' group.
                            If ArrReadSDHC(2) = "0" Then
                                FileXMLinviatiInSDHC = FileXMLinviatiInSDHC + 1
                            ElseIf ArrReadSDHC(2) = "1" Then
                                FileXMLpendentiInSDHC = FileXMLpendentiInSDHC + 1
                            ElseIf ArrReadSDHC(2) = "2" Then
                                FileXMLesportatiInSDHC = FileXMLesportatiInSDHC + 1
                            End If

                            ' n goes down and the read counter goes up only on status "00". A busy
                            ' reply therefore retries the same n.
                            FileLeftInRt = FileLeftInRt - 1
                            QuantiLetti = QuantiLetti + 1

                            ' Mode "C" stops after 5 reads and mode "F" after 10. The totals
                            ' therefore cover at most that many files, not every file.
                            If LetturaDa = "C" Then
                                If QuantiLetti = 5 Then Closecom = False
                            Else
                                If QuantiLetti = 10 Then Closecom = False
                            End If

                        End If
                    Else
                        ' A busy status here only sleeps. The Do loop then sends the same query
                        ' again.
                        If BufStatoPaper = "1A" Then
                            Thread.Sleep(50)
                        ElseIf BufStatoPaper = cPaperEnd Then
                            Protocollo = 6 : GoTo ImpostoErrore
                        ElseIf BufStatoPaper = cSpoOpen Then
                            Protocollo = 7 : GoTo ImpostoErrore
                        ElseIf BufStatoPaper = cDispNok Then
                            Protocollo = 8 : GoTo ImpostoErrore
                        Else
                            DammiPostaction(BufStatoPaper)
                            Protocollo = 9
                            GoTo ImpostoErrore
                        End If
                    End If

                Else
                    ' When n reaches 0, the loop ends without another query.
                    Closecom = False
                End If

            Loop

            ' The counts are stored as decimal text. They are 0 when nothing was read.
            DBArr(5) = FileXMLinviatiInSDHC.ToString.Trim
            DBArr(6) = FileXMLpendentiInSDHC.ToString.Trim
            DBArr(7) = FileXMLesportatiInSDHC.ToString.Trim

        Else
            DBArr(5) = "0"
            DBArr(6) = "0"
            DBArr(7) = "0"
        End If

Costruisco:

        ' Mode "C" writes serial, status, pending XML files, DFGE usage, next reset and last
        ' receipt.
        If LetturaDa = "C" Then
            If TipoFileXMLoTXT = 0 Then
                StrTmp = "MATRICOLA" & " = " + DBArr(1) + vbCrLf
                StrTmp += "STATO" & " = " + DBArr(4) + vbCrLf
                StrTmp += "FILE XML PENDENTI" & " = " + DBArr(6) + vbCrLf
                StrTmp += "OCCUPAZIONE DFGE" & " = " + DBArr(11) + vbCrLf
                StrTmp += "PROSSIMO AZZERAMENTO" & " = " + DBArr(14) + vbCrLf
                StrTmp += "ULTIMO SCONTRINO FISCALE" & " = " + DBArr(16) + vbCrLf
            Else
                ' The XML is built by joining strings, with each DBArr value placed directly as
                ' element text. The same declaration and root element are used in all three modes.
                StrTmp = "<?xml version=" + ControlChars.Quote + "1.0" + ControlChars.Quote + " encoding=" + ControlChars.Quote + "utf-8" + ControlChars.Quote + "?>" + vbCrLf
                StrTmp += "<InfoStampante>" + vbCrLf
                StrTmp += "  <" & "Matricola" & ">" + DBArr(1) + "</" + "Matricola" + ">" + vbCrLf
                StrTmp += "  <" & "Stato" & ">" + DBArr(4) + "</" + "Stato" + ">" + vbCrLf
                StrTmp += "  <" & "FileXMLpendenti" & ">" + DBArr(6) + "</" + "FileXMLpendenti" + ">" + vbCrLf
                StrTmp += "  <" & "OccupazioneDFGE" & ">" + DBArr(11) + "</" + "OccupazioneDFGE" + ">" + vbCrLf
                StrTmp += "  <" & "ProssimoAzzeramento" & ">" + DBArr(14) + "</" + "ProssimoAzzeramento" + ">" + vbCrLf
                StrTmp += "  <" & "UltimoScontrinoFiscale" & ">" + DBArr(16) + "</" + "UltimoScontrinoFiscale" + ">" + vbCrLf
                StrTmp += "</" + "InfoStampante" + ">" + vbCrLf
            End If
            GoTo ScrivoToFile
        End If

        ' Mode "S" writes only serial, next reset and last receipt. It sends no ",/7/" query and
        ' runs no "z" loop.
        If LetturaDa = "S" Then
            If TipoFileXMLoTXT = 0 Then
                StrTmp = "MATRICOLA" & " = " + DBArr(1) + vbCrLf
                StrTmp += "PROSSIMO AZZERAMENTO" & " = " + DBArr(14) + vbCrLf
                StrTmp += "ULTIMO SCONTRINO FISCALE" & " = " + DBArr(16) + vbCrLf
            Else
                StrTmp = "<?xml version=" + ControlChars.Quote + "1.0" + ControlChars.Quote + " encoding=" + ControlChars.Quote + "utf-8" + ControlChars.Quote + "?>" + vbCrLf
                StrTmp += "<InfoStampante>" + vbCrLf
                StrTmp += "  <" & "Matricola" & ">" + DBArr(1) + "</" + "Matricola" + ">" + vbCrLf
                StrTmp += "  <" & "ProssimoAzzeramento" & ">" + DBArr(14) + "</" + "ProssimoAzzeramento" + ">" + vbCrLf
                StrTmp += "  <" & "UltimoScontrinoFiscale" & ">" + DBArr(16) + "</" + "UltimoScontrinoFiscale" + ">" + vbCrLf
                StrTmp += "</" + "InfoStampante" + ">" + vbCrLf
            End If
            GoTo ScrivoToFile
        End If

        ' Mode "F" writes every slot, grouped in XML under printer, transmission, DFGE and fiscal
        ' memory elements.
        If LetturaDa = "F" Then
            If TipoFileXMLoTXT = 0 Then
                StrTmp = "VERSIONE TelreRio" & " = " + DBArr(17) + vbCrLf
                StrTmp += "MODELLO" & " = " + DBArr(0) + vbCrLf
                StrTmp += "MATRICOLA" & " = " + DBArr(1) + vbCrLf
                ' The activation date line is left out entirely when that value is empty.
                If DBArr(2).Length > 0 Then
                    StrTmp += "DATA ATTIVAZIONE" & " = " + DBArr(2) + vbCrLf
                End If
                StrTmp += "VERSIONE FIRMWARE" & " = " + DBArr(3) + vbCrLf
                StrTmp += "STATO" & " = " + DBArr(4) + vbCrLf
                StrTmp += "FILE XML TRASMESSI" & " = " + DBArr(5) + vbCrLf
                StrTmp += "FILE XML PENDENTI" & " = " + DBArr(6) + vbCrLf
                StrTmp += "FILE XML ESPORTATI" & " = " + DBArr(7) + vbCrLf
                StrTmp += "NUMERO DFGE" & " = " + DBArr(8) + vbCrLf
                StrTmp += "DATA FINE DFGE" & " = " + DBArr(9) + vbCrLf
                StrTmp += "GIORNI RIMANENTI DFGE" & " = " + DBArr(10) + vbCrLf
                StrTmp += "OCCUPAZIONE DFGE" & " = " + DBArr(11) + vbCrLf
                StrTmp += "STATO MEMORIA FISCALE" & " = " + DBArr(12) + vbCrLf
                StrTmp += "TOTALE AZZERAMENTI" & " = " + DBArr(13) + vbCrLf
                StrTmp += "PROSSIMO AZZERAMENTO" & " = " + DBArr(14) + vbCrLf
                StrTmp += "AZZERAMENTI RIMANENTI" & " = " + DBArr(15) + vbCrLf
                StrTmp += "ULTIMO SCONTRINO FISCALE" & " = " + DBArr(16) + vbCrLf
            Else
                StrTmp = "<?xml version=" + ControlChars.Quote + "1.0" + ControlChars.Quote + " encoding=" + ControlChars.Quote + "utf-8" + ControlChars.Quote + "?>" + vbCrLf
                StrTmp += "<InfoStampante>" + vbCrLf
                StrTmp += "  <" & "VersioneBravoRix_Pro" & ">" + DBArr(17) + "</" + "VersioneBravoRix_Pro" + ">" + vbCrLf

                StrTmp += "  <DatiStampante>" + vbCrLf
                StrTmp += "    <" & "Modello" & ">" + DBArr(0) + "</" + "Modello" + ">" + vbCrLf
                StrTmp += "    <" & "Matricola" & ">" + DBArr(1) + "</" + "Matricola" + ">" + vbCrLf
                If DBArr(2).Length > 0 Then
                    StrTmp += "    <" & "DataAttivazione" & ">" + DBArr(2) + "</" + "DataAttivazione" + ">" + vbCrLf
                End If
                StrTmp += "    <" & "VersioneFirmware" & ">" + DBArr(3) + "</" + "VersioneFirmware" + ">" + vbCrLf
                StrTmp += "    <" & "Stato" & ">" + DBArr(4) + "</" + "Stato" + ">" + vbCrLf
                StrTmp += "  </" + "DatiStampante" + ">" + vbCrLf

                StrTmp += "  <DatiTrasmissione>" + vbCrLf
                StrTmp += "    <" & "FileXMLinviati" & ">" + DBArr(5) + "</" + "FileXMLinviati" + ">" + vbCrLf
                StrTmp += "    <" & "FileXMLpendenti" & ">" + DBArr(6) + "</" + "FileXMLpendenti" + ">" + vbCrLf
                StrTmp += "    <" & "FileXMLesportati" & ">" + DBArr(7) + "</" + "FileXMLesportati" + ">" + vbCrLf
                StrTmp += "  </" + "DatiTrasmissione" + ">" + vbCrLf

                StrTmp += "  <DatiDFGE>" + vbCrLf
                StrTmp += "    <" & "Numero" & ">" + DBArr(8) + "</" + "Numero" + ">" + vbCrLf
                StrTmp += "   <" & "DataFine" & ">" + DBArr(9) + "</" + "DataFine" + ">" + vbCrLf
                StrTmp += "    <" & "GiorniRimanenti" & ">" + DBArr(10) + "</" + "GiorniRimanenti" + ">" + vbCrLf
                StrTmp += "    <" & "Occupazione" & ">" + DBArr(11) + "</" + "Occupazione" + ">" + vbCrLf
                StrTmp += "  </" + "DatiDFGE" + ">" + vbCrLf

                StrTmp += "  <DatiMF>" + vbCrLf
                StrTmp += "    <" & "StatoMF" & ">" + DBArr(12) + "</" + "StatoMF" + ">" + vbCrLf
                StrTmp += "    <" & "TotaleAzzeramenti" & ">" + DBArr(13) + "</" + "TotaleAzzeramenti" + ">" + vbCrLf
                StrTmp += "    <" & "ProssimoAzzeramento" & ">" + DBArr(14) + "</" + "ProssimoAzzeramento" + ">" + vbCrLf
                StrTmp += "    <" & "AzzeramentiRimanenti" & ">" + DBArr(15) + "</" + "AzzeramentiRimanenti" + ">" + vbCrLf
                StrTmp += "    <" & "UltimoScontrinoFiscale" & ">" + DBArr(16) + "</" + "UltimoScontrinoFiscale" + ">" + vbCrLf
                StrTmp += "  </" + "DatiMF" + ">" + vbCrLf
                StrTmp += "</" + "InfoStampante" + ">" + vbCrLf
            End If

        End If

ScrivoToFile:
        ' Writing to the .tmp file and then renaming it means the target path only ever appears
        ' with complete content.
        Dim pathTMP As String = ""
        Try
            ' Any .tmp file left from an earlier run is removed first, so the writer starts from
            ' an empty file.
            pathTMP = Path.Combine(StrFilePath, StrFileNameApp)
            If File.Exists(pathTMP) Then
                File.Delete(pathTMP)
            End If
            ' StreamWriter writes UTF-8 by default, which matches the encoding declared in the XML
            ' header.
            Using objWriterPoll3 As New System.IO.StreamWriter(pathTMP, False)
                objWriterPoll3.Write(StrTmp)
                objWriterPoll3.Flush()
                objWriterPoll3.Close()
            End Using
            ' Rename is the Visual Basic file-system rename. The target was deleted earlier, so it
            ' normally does not exist at this point.
            Rename(pathTMP, FilePath)
        Catch ex As Exception
            Protocollo = 11
        End Try
        ' Any exception while deleting, writing or renaming gives code 11.
        If Protocollo = 11 Then GoTo ImpostoErrore

        ' Success is logged only when OrCompattoVerboso is above 0. No success file is written.
        If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione READINFO eseguita con successo: " & BufCmd, "", 0)

        Exit Sub

' Every failure path ends here. Protocollo picks the message, which is logged if verbose and
' written to the error file deleted at the start.
ImpostoErrore:
        If Protocollo = 1 Then
            StrUnderTmp = "Struttura Errata Comando: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Struttura Errata Comando: " & BufCmd, "", 0)
        ElseIf Protocollo = 2 Then
            StrUnderTmp = "Path indicato nel comando è inesistente: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Path indicato nel comando è inesistente: " & BufCmd, "", 0)
        ElseIf Protocollo = 3 Then
            StrUnderTmp = "Nome File indicato nel comando è inesistente: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Nome File indicato nel comando è inesistente: " & BufCmd, "", 0)
        ElseIf Protocollo = 4 Then
            StrUnderTmp = "Il File deve essere TXT o XML. Il tipo file file nel comando è errato: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Il File deve essere TXT o XML. Il tipo file file nel comando è errato: " & BufCmd, "", 0)
        ElseIf Protocollo = 5 Then
            StrUnderTmp = "Operazione abbandonata. Errore nell'acquisizione delle Info dalla stampante: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. Errore nell'acquisizione delle Info dalla stampante: " & BufCmd, "", 0)
        ElseIf Protocollo = 6 Then
            StrUnderTmp = "Operazione abbandonata. Stampante in stato di FINE CARTA: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. Stampante in stato di FINE CARTA: " & BufCmd, "", 0)
        ElseIf Protocollo = 7 Then
            StrUnderTmp = "Operazione abbandonata. Stampante in stato di SPORTELLO APERTO: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. Stampante in stato di SPORTELLO APERTO: " & BufCmd, "", 0)
        ElseIf Protocollo = 8 Then
            StrUnderTmp = "Operazione abbandonata. Stampante in stato di DISPLAY DISCONNESSO: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. Stampante in stato di DISPLAY DISCONNESSO: " & BufCmd, "", 0)
        ElseIf Protocollo = 9 Then
            ' Code 9 adds PostActionError in lower case, between the fixed text and the command.
            StrUnderTmp = "Operazione abbandonata. Errore in Risposta: " & PostActionError.ToLower + ": " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. Errore in Risposta: " & PostActionError.ToLower + ": " & BufCmd, "", 0)
        ElseIf Protocollo = 10 Then
            StrUnderTmp = "Operazione abbandonata. MEMORIA FISCALE NON COLLEGATA: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. MEMORIA FISCALE NON COLLEGATA: " & BufCmd, "", 0)
        ElseIf Protocollo = 11 Then
            StrUnderTmp = "Operazione abbandonata. ERRORE IN SCRITTURA FILE: " & BufCmd
            If OrCompattoVerboso > 0 Then ScriviLog(1, "     " & "Operazione abbandonata. ERRORE IN SCRITTURA FILE: " & BufCmd, "", 0)
        End If
        ' The error file is overwritten, not appended to. A failure while writing it is ignored,
        ' so the method always returns normally from here.
        Try
            Using objWriterError As New System.IO.StreamWriter(FilePathErrors, False)
                objWriterError.Write(StrUnderTmp)
                objWriterError.Flush()
                objWriterError.Close()
            End Using
        Catch ex As Exception
        End Try
        Exit Sub
    End Sub
End Class
