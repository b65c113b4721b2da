Imports System.IO
Imports System.Threading

Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

#Region "Funzioni Comuni per le varie funzioni Tecniche"

#Region " Funzione Scrivi Configurazioni "
    ''' <summary>
    ''' Reads Configurazione.TXT from PathSalvaFileConfigurazioni and checks that it matches the
    ''' connected model and firmware family. It then parses every section before sending
    ''' anything, and sends the sections in a fixed order: headers, footer, company name, rates,
    ''' ventilation, rounding, ATECO codes, categories, departments, payments, message,
    ''' parameters, optional keyboard and sales files, logos, and Ethernet settings last.
    ''' </summary>
    Private Sub ScriviConfigurazioni()
        ' The wait cursor, Panel28 and the text in Label242 make up the progress display for the
        ' whole upload. Each exit path below, whether success, refusal or failure, sets the cursor
        ' back to default and hides Panel28. Any new exit added to this method must do the same,
        ' or the form is left looking busy.
        Me.Cursor = Cursors.WaitCursor
        ' Label242 is rewritten at the start of each stage. The Fine handler later copies its
        ' current text into its error message, so these status texts also name the stage that
        ' failed.
        Label242.Text = "Lettura file configurazione in corso..."
        Panel28.Visible = True

        ' Every file this method reads comes from this one folder: Configurazione.TXT,
        ' Configurazione_Tastiera.TXT, Configurazione_Vendita.TXT and the logo files BMP01.BMP to
        ' BMP09.BMP.
        Dim FilePathConfigurazioni As String = PathSalvaFileConfigurazioni
        ' Path.Combine adds a separator only when one is missing, so the folder may end with or
        ' without a backslash here. The logo paths further down are joined with a literal "\"
        ' instead.
        Dim FilePathConfigurazioneCompleto As String = Path.Combine(FilePathConfigurazioni, "Configurazione.TXT")
        Dim Comando, statoFlag, riporto, testStringa, IPEthernet As String
        ' posizion is reused throughout. During parsing it holds 1-based results from InStr, where
        ' 0 means not found. In the DHCP, ETHERNET and static IP code it holds 0-based results
        ' from IndexOf, where -1 means not found. Its meaning therefore depends on which call set
        ' it last.
        Dim nIntestazioni, nFooter, posizion, x As Integer
        ' VB array bounds are upper indexes. Aliquote holds five rates, partite sixty departments
        ' and categoria twenty categories. paramS holds seven S limits and paramECR three values,
        ' while paramWLC and paramPLC hold nine fields each. The parsing loops and the S command
        ' below rely on exactly these counts.
        Dim Aliquote(4), partite(59), categoria(19), paramS(6), paramECR(2), paramWLC(8), paramPLC(8) As String
        ' Each of these six arrays has 20 slots, one for each key PAGAMENTO1 to PAGAMENTO20. The
        ' payment loop fills slot x from key x + 1 and sends it as payment number x + 1.
        Dim denominazioni(19), pagamenti(19), descPagamento(19), percentPagamneto(19), bitmap(19), naturaIVA(19) As String
        ' ivaStringetta holds the latest two-character reply code. Fine reports whatever it holds
        ' at that moment, so every GoTo Fine relies on it having just been set from the most
        ' recent reply.
        Dim ivaStringetta As String
        ' s1 to s4 and CmpA2 hold the five old-firmware rates after normalisation, just before
        ' they are joined into the b command.
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim s3 As String = ""
        Dim s4 As String = ""
        Dim CmpA2 As String = ""
        ' TestoCategoria and TestoReparto hold the current entry inside the category and
        ' department send loops. An empty value there means no command is sent for that number.
        Dim TestoCategoria As String = ""
        Dim TestoReparto As String = ""
        ' K2 is the busy-retry budget shared by every send step. Each step sets it back to 10
        ' right before its first send, so retries used by one step never reduce those of the next.
        Dim K2 As Integer = 0
        ' cc is the scratch string for all parsing. Each section copies the file text from its key
        ' onward into cc and then cuts it down, so nothing left in cc carries over from one
        ' section to the next.
        Dim cc As String = ""

        'Legge il file di Configurazione della Stampante da caricare, li inserisce dentro le variabili e poi controlla alcune di esse
        Dim ConfigurazioneStr As String = ""
        ' TempPos holds 1-based positions from InStr, where 0 means not found. The Substring calls
        ' below subtract 1 from it to get 0-based indexes.
        Dim TempPos As Integer = 0
        ' This flag only records whether reading the file failed. The GoTo ErroreConfigurazione
        ' statements further down jump to the label of the same name at the end of the method, not
        ' to this variable.
        Dim ErroreConfigurazione As Boolean = False
        ' Only the read is inside Try. Parsing problems below never rely on exceptions; they leave
        ' through GoTo to the ErroreConfigurazione label.
        Try
            ' An unreadable file is deleted before the error is shown.
            Using objReader As New System.IO.StreamReader(FilePathConfigurazioneCompleto)
                ' ReadToEnd consumes the whole stream, so the loop body runs at most once. An
                ' empty file skips the body and leaves ConfigurazioneStr empty. That empty text
                ' then fails the first-line check below because it contains no CRLF.
                Do While objReader.EndOfStream = False
                    ConfigurazioneStr = objReader.ReadToEnd()
                Loop
                ' The reader is closed here and disposed again when Using ends; a second close has
                ' no effect on a StreamReader.
                objReader.Close()
            End Using
        Catch ex As Exception
            ' Any exception counts as a read failure. This includes a Configurazione.TXT that does
            ' not exist, since the StreamReader constructor throws when the path cannot be opened.
            ErroreConfigurazione = True
        End Try
        ' The read-failure path shows its own message, resets the form and leaves with Exit Sub.
        ' It never reaches the ErroreConfigurazione label, which serves parse errors.
        If ErroreConfigurazione Then
            Try
                ' A failed delete is swallowed so the user still sees the message below.
                ' File.Delete does not throw when only the file itself is missing.
                System.IO.File.Delete(FilePathConfigurazioneCompleto)
            Catch ex1 As Exception

            End Try
            Me.Cursor = Cursors.Default
            Panel28.Visible = False
            Label242.Text = ""
            ' Play without a mode plays in the background, so the sound runs while the message box
            ' is open and is stopped once the user closes it. Both calls are skipped when
            ' BloccaAudio is True. The same pattern wraps every message box in this method.
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! File di configurazione corrotto! La richiesta di salvataggio configurazione su stampante è abbandonata.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            ' Every exit from this method repeats this reset block: keys unlocked, selection
            ' cleared, buttons recoloured and enabled, and Timer2 restarted at 200 ms.
            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        Else
            ' ConfRiga, ConfModello and ConfVersioneFW are used for the first-line check.
            ' ConfVersioneFW is later overwritten with the device's own version for the HYDRA and
            ' EDOPLUS checks, so it does not keep the file's version to the end.
            Dim ConfRiga As String = ""
            Dim ConfModello As String = ""
            Dim ConfVersioneFW As String = ""
            ' The first line must end with CRLF and start with "model;version;", both
            ' non-empty. Any other shape refuses the file.
            TempPos = InStr(1, ConfigurazioneStr, vbCrLf)
            ' InStr returns 0 when there is no CRLF anywhere. A one-line file or a file saved with
            ' bare LF line ends is therefore refused at this point.
            If TempPos = 0 Then
                GoTo ErroreConfigurazione
            Else
                ' Take a first line "ABC;X1;". Its CR sits at 1-based position 8, so Substring(0,
                ' 7) takes the 7 characters before it. The Substring(TempPos + 1) that follows
                ' starts at 0-based index 9, skipping the CR at index 7 and the LF at index 8.
                ' ConfigurazioneStr then begins at the second line, and every key search below
                ' looks only from there on.
                ConfRiga = ConfigurazioneStr.Substring(0, (TempPos - 1)).Trim
                'Taglia la prima riga dalla ConfigurazioneStr che la contiene
                ConfigurazioneStr = ConfigurazioneStr.Substring(TempPos + 1)
                'Controlla che al suo interno ci siano i Modelli e Versioni salvati
                TempPos = InStr(1, ConfRiga, ";", CompareMethod.Text)
                ' A first line without any ";", such as "ABC", is refused here before the model is
                ' even extracted.
                If TempPos = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    ' The model is trimmed and uppercased so the comparison with Modello further
                    ' down ignores case and surrounding spaces. For " abc ;X1;" this gives "ABC".
                    ConfModello = ConfRiga.Substring(0, (TempPos - 1)).Trim.ToUpper
                    'Taglia via il Modello che controllerà in un secondo momento
                    ConfRiga = ConfRiga.Substring(TempPos)
                    'Taglia il resto fino al punto e virgola dopo la versione
                    TempPos = InStr(1, ConfRiga, ";", CompareMethod.Text)
                    ' The version needs its own closing ";". "ABC;X1" without the final semicolon
                    ' is refused, while anything after the second ";" on the first line is
                    ' ignored.
                    If TempPos = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        'Legge la versione e memorizza
                        ConfVersioneFW = ConfRiga.Substring(0, (TempPos - 1)).Trim
                        ' The Then branch is empty, so only the Else acts. An empty model or
                        ' version, as in ";X1;" or "ABC;;", is refused here.
                        If ConfModello.Length > 0 And ConfVersioneFW.Length > 0 Then
                        Else
                            GoTo ErroreConfigurazione
                        End If
                        'Controlla se il Firmware è compatibile
                        Dim Err1818 As Boolean = False
                        ' A saved firmware version containing G or Z marks the new firmware
                        ' family. The file is accepted only when this matches ModelloNewFW for
                        ' the connected device. A file from a G or Z version loads only on a
                        ' device with ModelloNewFW True, and any other file loads only on a
                        ' device with it False.
                        If ConfVersioneFW.ToUpper.Contains("G") Or ConfVersioneFW.ToUpper.Contains("Z") Then
                            ' The test runs on the uppercased version, so a lowercase "g" or "z"
                            ' anywhere in it also marks the new family. For example, "x1g2" sets
                            ' Err1818 True.
                            Err1818 = True
                        End If
                        ' ModelloNewFW is only read here. The same flag later picks between the
                        ' old and new layouts for the rates, ventilation, ATECO codes,
                        ' departments, parameters and Ethernet command. This check therefore keeps
                        ' the file's field layout in step with the commands that will carry it.
                        If ModelloNewFW <> Err1818 Then
                            Me.Cursor = Cursors.Default
                            Panel28.Visible = False
                            Label242.Text = ""
                            If BloccaAudio = False Then
                                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                            End If
                            MsgBox("ATTENZIONE!! File di configurazione non corrispondente! Il file di configurazione utilizzato è stato generato su una RT con Firmware non compatibile con la RT attualmente connessa.", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then
                                My.Computer.Audio.Stop()
                            End If
                            LockKey = False
                            TastoSeloTec = 0
                            SettaColoreTastiTec()
                            AbilitaTastiDisplay()
                            Timer2.Interval = 200
                            Timer2.Enabled = True
                            Exit Sub
                        End If
                        'Controlla se Modello uguale
                        Dim Errore1818 As Integer = 0
                        ' The model name must match exactly, ignoring case, after the name
                        ' from the file has been trimmed.
                        If ConfModello <> Modello.ToUpper Then
                            ' Errore1818 only ever takes 0 or 3 here, and 3 is the single value
                            ' tested just below.
                            Errore1818 = 3
                        End If
                        If Errore1818 = 3 Then
                            Me.Cursor = Cursors.Default
                            Panel28.Visible = False
                            Label242.Text = ""
                            If BloccaAudio = False Then
                                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                            End If
                            MsgBox("ATTENZIONE!! File di configurazione non utilizzabile perchè non corrispondente al modello della stampante.", MsgBoxStyle.Exclamation, "Avviso")
                            If BloccaAudio = False Then
                                My.Computer.Audio.Stop()
                            End If
                            LockKey = False
                            TastoSeloTec = 0
                            SettaColoreTastiTec()
                            AbilitaTastiDisplay()
                            Timer2.Interval = 200
                            Timer2.Enabled = True
                            Exit Sub
                        End If
                    End If
                End If
            End If
            ' At this point the first line has passed every check. The warning below is shown even
            ' though nothing has been parsed yet, and the user can only acknowledge it; there is
            ' no way to cancel from here.
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            End If
            ' This reminder is shown only once the model and firmware checks have passed,
            ' before any section is parsed or sent.
            MsgBox("ATTENZIONE!! Si ricorda che al termine dell 'invio della configurazione della stampante, in caso di modifica dei parametri Ethernet se utilizzati dall'attuale connessione, sarà necessario spengere e accendere la stampante e chiudere e riaprire l'telreRio per ristabilire la connessione!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If

            'Legge le Intestazioni
            Dim pHeader(7), pHeaderF(7) As String
            ' TxtIntestazioni has 60 slots so the same array can hold the 60 REPARTO keys later.
            ' Each section overwrites only the slots it needs before using them.
            Dim TxtIntestazioni(59) As String
            ' Every header slot starts with empty text and flag "0". A key line with nothing after
            ' its "=" therefore still gives a valid pair in the H command.
            For nIntestazioni = 0 To 7
                pHeader(nIntestazioni) = ""
                pHeaderF(nIntestazioni) = "0"
                ' Each key includes its "=", so a shorter key cannot match inside a longer one
                ' (HEADER1= against HEADER10=, for example). InStr with CompareMethod.Text
                ' ignores case and finds the first occurrence anywhere in the file, so line
                ' order does not matter.
                TxtIntestazioni(nIntestazioni) = "HEADER" + (nIntestazioni + 1).ToString.Trim + "="
            Next
            ' All 8 header keys are required. One missing HEADERn= key refuses the whole file,
            ' even when the other seven are fine.
            For nIntestazioni = 0 To 7
                ' posizion is the 1-based start of the key, so Substring(posizion - 1) makes cc
                ' begin exactly at the key. Searching for CRLF in cc then finds the end of that
                ' same line.
                posizion = InStr(1, ConfigurazioneStr, TxtIntestazioni(nIntestazioni), CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    ' A key on the last line of the file with no CRLF after it is refused, so the
                    ' file needs a line break after its final entry.
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' "HEADER1=" is 8 characters long. A line with nothing after it keeps
                        ' an empty text and flag "0". The text field is not trimmed, so its
                        ' leading spaces reach the printer, while the flag is trimmed. A "/"
                        ' in the text becomes cTilde, as in the categories.
                        If cc.Length > 8 Then
                            ' For "HEADER3= Shop;2;" the line trim leaves it unchanged and
                            ' Substring(8) gives " Shop;2;". The text becomes " Shop", leading
                            ' space kept, and the flag becomes "2". Anything after the second ";"
                            ' is ignored.
                            cc = cc.Substring(8)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                pHeader(nIntestazioni) = Replace(cc.Substring(0, (posizion - 1)), "/", cTilde)
                                cc = cc.Substring(posizion)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                ' The flag must also be closed by ";". "HEADER1=Shop;2" without it
                                ' refuses the file.
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    pHeaderF(nIntestazioni) = cc.Substring(0, (posizion - 1)).Trim
                                    ' A header flag other than 0 to 4 refuses the whole file,
                                    ' whereas the rounding value below is silently coerced.
                                    If pHeaderF(nIntestazioni) = "0" Or pHeaderF(nIntestazioni) = "1" Or pHeaderF(nIntestazioni) = "2" Or pHeaderF(nIntestazioni) = "3" Or pHeaderF(nIntestazioni) = "4" Then
                                    Else
                                        GoTo ErroreConfigurazione
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            'Legge Footer
            Dim pFooter(5), pFooterF(5), pFooterC(7) As String
            ' Footer slots start with empty text, flag "0" and third value "0". These are the
            ' values sent for a FOOTERn line with nothing after its "=".
            For nFooter = 0 To 5
                pFooter(nFooter) = ""
                pFooterF(nFooter) = "0"
                pFooterC(nFooter) = "0"
                ' TxtIntestazioni is reused for every section's key names. It has 60 slots to
                ' fit the departments.
                TxtIntestazioni(nFooter) = "FOOTER" + (nFooter + 1).ToString.Trim + "="
            Next
            For nFooter = 0 To 5
                ' FOOTER1= to FOOTER6= are all 8 characters long, the same as the header keys.
                ' This is why the fixed Substring(8) below fits every footer key.
                posizion = InStr(1, ConfigurazioneStr, TxtIntestazioni(nFooter), CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        If cc.Length > 8 Then
                            cc = cc.Substring(8)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                ' For "FOOTER2=Grazie;1;0;" the text becomes "Grazie", the flag
                                ' "1" and the third value "0". All three must be followed by ";",
                                ' or the file is refused.
                                pFooter(nFooter) = Replace(cc.Substring(0, (posizion - 1)), "/", cTilde)
                                cc = cc.Substring(posizion)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    pFooterF(nFooter) = cc.Substring(0, (posizion - 1)).Trim
                                    ' Footer flags follow the same 0 to 4 range as header flags,
                                    ' and a value outside it refuses the whole file.
                                    If pFooterF(nFooter) = "0" Or pFooterF(nFooter) = "1" Or pFooterF(nFooter) = "2" Or pFooterF(nFooter) = "3" Or pFooterF(nFooter) = "4" Then
                                    Else
                                        GoTo ErroreConfigurazione
                                    End If
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        pFooterC(nFooter) = cc.Substring(0, (posizion - 1)).Trim
                                        ' The third footer field accepts only 0, 1 or 2.
                                        If pFooterC(nFooter) = "0" Or pFooterC(nFooter) = "1" Or pFooterC(nFooter) = "2" Then
                                        Else
                                            GoTo ErroreConfigurazione
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            'Legge Denominazione
            Dim txtdenomina As String
            ' DENOMINAZIONE= has no number suffix and is matched at its first occurrence anywhere
            ' after the first line.
            posizion = InStr(1, ConfigurazioneStr, "DENOMINAZIONE=", CompareMethod.Text)
            If posizion = 0 Then
                GoTo ErroreConfigurazione
            Else
                cc = ConfigurazioneStr.Substring(posizion - 1)
                posizion = InStr(1, cc, vbCrLf)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = cc.Substring(0, (posizion - 1)).Trim
                    ' This default is sent when the line carries no value after
                    ' "DENOMINAZIONE=" (14 characters).
                    txtdenomina = "000000000000"
                    ' DENOMINAZIONE= is 14 characters, so Length > 14 means at least one character
                    ' follows the "=". The value must still end in ";": "DENOMINAZIONE=ABC"
                    ' without it refuses the file.
                    If cc.Length > 14 Then
                        cc = cc.Substring(14)
                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            ' Only the text before the first ";" is kept, trimmed. Any further
                            ' fields on the line are ignored.
                            txtdenomina = cc.Substring(0, (posizion - 1)).Trim
                        End If
                    End If
                End If
            End If
            ' The rates section has two layouts. Old firmware takes five rates, one per ";" field.
            ' New firmware takes one long line of 36 fields, stored whole in Aliquote(0).
            If ModelloNewFW = False Then
                'Legge Aliquote IVA
                For x = 0 To 4
                    ' Old firmware takes five rates, each of which must be followed by ";". An
                    ' empty value after the key keeps every rate at "0.00".
                    Aliquote(x) = "0.00"
                Next
                ' ALIQUOTE_IVA= is 13 characters, which matches the Substring(13) used in both
                ' branches.
                posizion = InStr(1, ConfigurazioneStr, "ALIQUOTE_IVA=", CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' A bare "ALIQUOTE_IVA=" line keeps all five defaults. Once any value
                        ' follows the key, all five fields must be present, each closed by ";".
                        If cc.Length > 13 Then
                            cc = cc.Substring(13)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                ' For "ALIQUOTE_IVA=22;10;4;0;0;" the fields give Aliquote(0) to
                                ' (4) as "22", "10", "4", "0" and "0". Each value is trimmed, and
                                ' text after the fifth ";" is ignored. The comma and padding rules
                                ' are applied only when the b command is built.
                                Aliquote(0) = cc.Substring(0, (posizion - 1)).Trim
                                cc = cc.Substring(posizion)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    Aliquote(1) = cc.Substring(0, (posizion - 1)).Trim
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        Aliquote(2) = cc.Substring(0, (posizion - 1)).Trim
                                        cc = cc.Substring(posizion)
                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                        If posizion = 0 Then
                                            GoTo ErroreConfigurazione
                                        Else
                                            Aliquote(3) = cc.Substring(0, (posizion - 1)).Trim
                                            cc = cc.Substring(posizion)
                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                            If posizion = 0 Then
                                                GoTo ErroreConfigurazione
                                            Else
                                                Aliquote(4) = cc.Substring(0, (posizion - 1)).Trim
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' On new firmware the line is split in one step instead of being cut field by
                ' field. The values therefore do not each need a closing ";"; only the total
                ' number of fields matters.
                posizion = InStr(1, ConfigurazioneStr, "ALIQUOTE_IVA=", CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' New firmware needs at least 36 fields on this line, and a shorter
                        ' line refuses the file. The first 12 are rates, with comma turned
                        ' into dot and ".00" added when there is no dot and the rate is
                        ' shorter than 3 characters. For example, "22" becomes "22.00", "4,5"
                        ' becomes "4.5" and "100" stays "100". Fields 12 to 35 are copied
                        ' trimmed. All 36 are joined with "/", ending in "/".
                        cc = cc.Substring(13)
                        ' Split returns one more part than there are semicolons. 36 values with a
                        ' trailing ";" give 37 parts and pass, and 36 values without it give 36
                        ' and also pass. A bare "ALIQUOTE_IVA=" leaves an empty string after
                        ' Substring(13), which splits into one part and is refused.
                        Dim compass() As String = cc.Split(";"c)
                        If compass.Length < 36 Then GoTo ErroreConfigurazione
                        Dim aliqutot As String = ""
                        ' Aliquote(0) is cleared before the loop because it collects every field
                        ' in turn. Slots 1 to 4 are not filled on this path.
                        Aliquote(0) = ""
                        For x = 0 To 11
                            aliqutot = compass(x).Trim.Replace(",", ".")
                            posizion = aliqutot.IndexOf(".")
                            If posizion = -1 And aliqutot.Length < 3 Then
                                aliqutot = aliqutot + ".00"
                            End If
                            ' Each normalised rate is followed by "/". After the loop, Aliquote(0)
                            ' therefore begins like "22.00/10.00/4.5/..." and is ready for the b
                            ' command without further changes.
                            Aliquote(0) = Aliquote(0) + aliqutot + "/"
                        Next
                        ' Fields 12 to 35 are not normalised. Parts past index 35, including the
                        ' empty one produced by a trailing ";", are dropped.
                        For x = 12 To 35
                            Aliquote(0) = Aliquote(0) + compass(x).Trim + "/"
                        Next x
                    End If
                End If

            End If
            ' venti keeps its empty value on new firmware, where the ventilation command is never
            ' sent.
            Dim venti As String = ""
            If ModelloNewFW = False Then
                ' Keys are matched at their first occurrence in the file. ATECO_VENTILAZIONE=
                ' also contains this key, so the VENTILAZIONE= line has to come before it in
                ' the file for the right value to be read.
                posizion = InStr(1, ConfigurazioneStr, "VENTILAZIONE=", CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' This default is sent when the line carries no value after
                        ' "VENTILAZIONE=".
                        venti = "000100000"
                        ' VENTILAZIONE= is 13 characters, so Length > 13 means at least one
                        ' character follows the key.
                        If cc.Length > 13 Then
                            cc = cc.Substring(13)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                ' Only the first field is kept, trimmed, and it goes unchanged
                                ' into a fixed position of the ventilation command.
                                venti = cc.Substring(0, (posizion - 1)).Trim
                            End If
                        End If
                    End If
                End If
            End If

            'Legge Arrotondamento
            Dim ArrosConf As String = "0"
            ' ARROTONDAMENTO= is 15 characters, matching the Substring(15) below. A bare key keeps
            ' ArrosConf at "0".
            posizion = InStr(1, ConfigurazioneStr, "ARROTONDAMENTO=", CompareMethod.Text)
            If posizion = 0 Then
                GoTo ErroreConfigurazione
            Else
                cc = ConfigurazioneStr.Substring(posizion - 1)
                posizion = InStr(1, cc, vbCrLf)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = cc.Substring(0, (posizion - 1)).Trim
                    If cc.Length > 15 Then
                        cc = cc.Substring(15)
                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            ' For "ARROTONDAMENTO= 1 ;" the field trims to "1" and is kept. For
                            ' "ARROTONDAMENTO=2;" it becomes "0".
                            cc = cc.Substring(0, (posizion - 1)).Trim
                            ' Anything other than "0" or "1" is sent as "0" rather than
                            ' refusing the file.
                            If cc <> "0" And cc <> "1" Then
                                ArrosConf = "0"
                            Else
                                ArrosConf = cc
                            End If
                        End If
                    End If
                End If
            End If

            ' These defaults are sent for any ATECO line that carries no value.
            Dim ATECODICI As String = "000000/000000/000000/000000/000000/"
            Dim ATECODESCRIZIONI As String = "ATECO-1/ATECO-2/ATECO-3/ATECO-4/ATECO-5/"
            Dim ATECOALIQUOTE As String = "0/0/0/0/0/"
            Dim ATECOCODICINATURA As String = "000000/000000/000000/000000/000000/000000/"
            Dim ATECODESCRIZIONINATURA As String = "ATECO-6/ATECO-7/ATECO-8/ATECO-9/ATECO-10/ATECO-11/"
            Dim ATECONATURA As String = "0/0/0/0/0/0/"
            Dim ATECOCODICEVENTILAZIONE As String = "000000/"
            Dim ATECODESCRIZIONEVENTILAZIONE As String = "ATECO-12/"
            Dim ATECOVENTILAZIONE As String = "0/"
            ' On old firmware each ATECO list has its own line and later its own command. New
            ' firmware reads only ATECO_CODICI= and ATECO_DESCRIZIONI= and merges the two.
            If ModelloNewFW = False Then
                'Legge ATECO_CODICI
                posizion = InStr(1, ConfigurazioneStr, "ATECO_CODICI=", CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' ATECO_CODICI= is 13 characters. For "ATECO_CODICI=111111;222222;" the
                        ' result is "111111/222222/". The value is neither trimmed nor counted, so
                        ' the number of codes sent is whatever the line holds.
                        If cc.Length > 13 Then
                            cc = cc.Substring(13)
                            ' The whole remainder is kept with ";" turned into "/", so a
                            ' trailing ";" becomes the trailing "/" that the command expects.
                            ATECODICI = cc.Replace(";", "/")
                        End If

                        'Legge ATECO_DESCRIZIONI
                        posizion = InStr(1, ConfigurazioneStr, "ATECO_DESCRIZIONI=", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = ConfigurazioneStr.Substring(posizion - 1)
                            posizion = InStr(1, cc, vbCrLf)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                cc = cc.Substring(0, (posizion - 1)).Trim
                                ' ATECO_DESCRIZIONI= is 18 characters. A bare key keeps the
                                ' default descriptions ATECO-1 to ATECO-5.
                                If cc.Length > 18 Then
                                    cc = cc.Substring(18)
                                    ATECODESCRIZIONI = cc.Replace(";", "/")
                                End If
                                'Legge ATECO_ALIQUOTE
                                posizion = InStr(1, ConfigurazioneStr, "ATECO_ALIQUOTE=", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    cc = ConfigurazioneStr.Substring(posizion - 1)
                                    posizion = InStr(1, cc, vbCrLf)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        cc = cc.Substring(0, (posizion - 1)).Trim
                                        ' ATECO_ALIQUOTE= is 15 characters. Its values pass
                                        ' through with only ";" changed to "/".
                                        If cc.Length > 15 Then
                                            cc = cc.Substring(15)
                                            ATECOALIQUOTE = cc.Replace(";", "/")
                                        End If
                                        'Legge ATECO_CODICI_NATURA
                                        posizion = InStr(1, ConfigurazioneStr, "ATECO_CODICI_NATURA=", CompareMethod.Text)
                                        ' A file without ATECO_CODICI_NATURA= is still
                                        ' accepted. The jump goes straight to the categories,
                                        ' so none of the natura or ventilation ATECO keys are
                                        ' read, and their defaults are what get sent later.
                                        ' Any other missing ATECO key refuses the whole file.
                                        If posizion = 0 Then
                                            GoTo frCategorie
                                        Else
                                            cc = ConfigurazioneStr.Substring(posizion - 1)
                                            posizion = InStr(1, cc, vbCrLf)
                                            If posizion = 0 Then
                                                GoTo ErroreConfigurazione
                                            Else
                                                cc = cc.Substring(0, (posizion - 1)).Trim
                                                ' ATECO_CODICI_NATURA= is 20 characters. Once this
                                                ' key is present, the five keys after it are
                                                ' required again, since each of them refuses the
                                                ' file when missing.
                                                If cc.Length > 20 Then
                                                    cc = cc.Substring(20)
                                                    ATECOCODICINATURA = cc.Replace(";", "/")
                                                End If
                                                'Legge ATECO_DESCRIZIONI_NATURA
                                                posizion = InStr(1, ConfigurazioneStr, "ATECO_DESCRIZIONI_NATURA=", CompareMethod.Text)
                                                If posizion = 0 Then
                                                    GoTo ErroreConfigurazione
                                                Else
                                                    cc = ConfigurazioneStr.Substring(posizion - 1)
                                                    posizion = InStr(1, cc, vbCrLf)
                                                    If posizion = 0 Then
                                                        GoTo ErroreConfigurazione
                                                    Else
                                                        cc = cc.Substring(0, (posizion - 1)).Trim
                                                        ' ATECO_DESCRIZIONI_NATURA= is 25 characters. Its
                                                        ' defaults name entries ATECO-6 to ATECO-11,
                                                        ' continuing the numbering of the five plain
                                                        ' descriptions.
                                                        If cc.Length > 25 Then
                                                            cc = cc.Substring(25)
                                                            ATECODESCRIZIONINATURA = cc.Replace(";", "/")
                                                        End If
                                                        'Legge ATECO_NATURA
                                                        posizion = InStr(1, ConfigurazioneStr, "ATECO_NATURA=", CompareMethod.Text)
                                                        If posizion = 0 Then
                                                            GoTo ErroreConfigurazione
                                                        Else
                                                            cc = ConfigurazioneStr.Substring(posizion - 1)
                                                            posizion = InStr(1, cc, vbCrLf)
                                                            If posizion = 0 Then
                                                                GoTo ErroreConfigurazione
                                                            Else
                                                                cc = cc.Substring(0, (posizion - 1)).Trim
                                                                ' ATECO_NATURA= is 13 characters. It matches only
                                                                ' where "ATECO_" is directly followed by "NATURA=",
                                                                ' so the longer natura keys do not set it off.
                                                                If cc.Length > 13 Then
                                                                    cc = cc.Substring(13)
                                                                    ATECONATURA = cc.Replace(";", "/")
                                                                End If
                                                                'Legge ATECO_CODICE_VENTILAZIONE
                                                                posizion = InStr(1, ConfigurazioneStr, "ATECO_CODICE_VENTILAZIONE=", CompareMethod.Text)
                                                                If posizion = 0 Then
                                                                    GoTo ErroreConfigurazione
                                                                Else
                                                                    cc = ConfigurazioneStr.Substring(posizion - 1)
                                                                    posizion = InStr(1, cc, vbCrLf)
                                                                    If posizion = 0 Then
                                                                        GoTo ErroreConfigurazione
                                                                    Else
                                                                        cc = cc.Substring(0, (posizion - 1)).Trim
                                                                        ' ATECO_CODICE_VENTILAZIONE= is 26 characters. Its
                                                                        ' single default entry pairs with the description
                                                                        ' default ATECO-12, giving 12 entries in total: five
                                                                        ' plain, six natura and one ventilation.
                                                                        If cc.Length > 26 Then
                                                                            cc = cc.Substring(26)
                                                                            ATECOCODICEVENTILAZIONE = cc.Replace(";", "/")
                                                                        End If
                                                                        'Legge ATECO_DESCRIZIONE_VENTILAZIONE
                                                                        posizion = InStr(1, ConfigurazioneStr, "ATECO_DESCRIZIONE_VENTILAZIONE=", CompareMethod.Text)
                                                                        If posizion = 0 Then
                                                                            GoTo ErroreConfigurazione
                                                                        Else
                                                                            cc = ConfigurazioneStr.Substring(posizion - 1)
                                                                            posizion = InStr(1, cc, vbCrLf)
                                                                            If posizion = 0 Then
                                                                                GoTo ErroreConfigurazione
                                                                            Else
                                                                                cc = cc.Substring(0, (posizion - 1)).Trim
                                                                                ' ATECO_DESCRIZIONE_VENTILAZIONE= is 31 characters,
                                                                                ' matching the Substring(31) below.
                                                                                If cc.Length > 31 Then
                                                                                    cc = cc.Substring(31)
                                                                                    ATECODESCRIZIONEVENTILAZIONE = cc.Replace(";", "/")
                                                                                End If
                                                                                'Legge ATECO_VENTILAZIONE
                                                                                posizion = InStr(1, ConfigurazioneStr, "ATECO_VENTILAZIONE=", CompareMethod.Text)
                                                                                If posizion = 0 Then
                                                                                    GoTo ErroreConfigurazione
                                                                                Else
                                                                                    cc = ConfigurazioneStr.Substring(posizion - 1)
                                                                                    posizion = InStr(1, cc, vbCrLf)
                                                                                    If posizion = 0 Then
                                                                                        GoTo ErroreConfigurazione
                                                                                    Else
                                                                                        cc = cc.Substring(0, (posizion - 1)).Trim
                                                                                        ' ATECO_VENTILAZIONE= is 19 characters. It also ends
                                                                                        ' in "VENTILAZIONE=", which is why the plain
                                                                                        ' VENTILAZIONE= search above depends on line order,
                                                                                        ' while this longer key is unaffected.
                                                                                        If cc.Length > 19 Then
                                                                                            cc = cc.Substring(19)
                                                                                            ATECOVENTILAZIONE = cc.Replace(";", "/")
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' These 12 placeholder code and description pairs are kept unless both lines
                ' split correctly.
                ATECODICI = "000000/ATECO-1/000000/ATECO-2/000000/ATECO-3/000000/ATECO-4/000000/ATECO-5/000000/ATECO-6/000000/ATECO-7/000000/ATECO-8/000000/ATECO-9/000000/ATECO-10/000000/ATECO-11/000000/ATECO-12/"
                ' On new firmware, ATECO_CODICI= and ATECO_DESCRIZIONI= must both be present, but
                ' their contents are not checked value by value. A wrong count only keeps the
                ' placeholders.
                posizion = InStr(1, ConfigurazioneStr, "ATECO_CODICI=", CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' Unlike the old-firmware path, there is no length test before
                        ' Substring(13). A bare "ATECO_CODICI=" line leaves an empty string, which
                        ' splits into one part and so keeps the placeholders.
                        cc = cc.Substring(13)
                        Dim compCodici() As String = cc.Split(";"c)
                        posizion = InStr(1, ConfigurazioneStr, "ATECO_DESCRIZIONI=", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = ConfigurazioneStr.Substring(posizion - 1)
                            posizion = InStr(1, cc, vbCrLf)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                cc = cc.Substring(0, (posizion - 1)).Trim
                                ' ATECO_DESCRIZIONI= is cut at its 18 characters in the same way,
                                ' with no length test.
                                cc = cc.Substring(18)
                                Dim compDescrizioni() As String = cc.Split(";"c)
                                ' Twelve values with a trailing ";" split into 13 parts, the
                                ' last one empty. For example, "A;B;...;L;" gives 13. The
                                ' codes and descriptions are then interleaved as
                                ' code/description pairs for entries 1 to 12. Any other count
                                ' keeps the placeholders.
                                If compCodici.Length = 13 And compDescrizioni.Length = 13 Then
                                    ' With codes "C1;C2;...;C12;" and descriptions
                                    ' "D1;D2;...;D12;", the result is "C1/D1/C2/D2/.../C12/D12/".
                                    ' Each part is trimmed before it is joined. The empty
                                    ' thirteenth parts are not used.
                                    ATECODICI = compCodici(0).Trim + "/" + compDescrizioni(0).Trim + "/" + compCodici(1).Trim + "/" + compDescrizioni(1).Trim + "/" + compCodici(2).Trim + "/" + compDescrizioni(2).Trim + "/" + compCodici(3).Trim + "/" + compDescrizioni(3).Trim + "/" + compCodici(4).Trim + "/" + compDescrizioni(4).Trim + "/" + compCodici(5).Trim + "/" + compDescrizioni(5).Trim + "/" + compCodici(6).Trim + "/" + compDescrizioni(6).Trim + "/" + compCodici(7).Trim + "/" + compDescrizioni(7).Trim + "/" + compCodici(8).Trim + "/" + compDescrizioni(8).Trim + "/" + compCodici(9).Trim + "/" + compDescrizioni(9).Trim + "/" + compCodici(10).Trim + "/" + compDescrizioni(10).Trim + "/" + compCodici(11).Trim + "/" + compDescrizioni(11).Trim + "/"
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'Legge Categorie, Reparti, Pagamenti e Messaggi
frCategorie:
            ' The label frCategorie is also the target of the jump taken when ATECO_CODICI_NATURA=
            ' is missing. Everything from here to the end of parsing therefore runs for both
            ' firmware families.
            For x = 0 To 19
                categoria(x) = ""
                ' Only the first ";"-terminated field after the key is kept as the category
                ' name.
                TxtIntestazioni(x) = "CATEGORIA" + (x + 1).ToString.Trim + "="
            Next
            For x = 0 To 19
                ' All 20 category keys are required. A missing CATEGORIAn= refuses the file, even
                ' though an empty category is allowed.
                posizion = InStr(1, ConfigurazioneStr, TxtIntestazioni(x), CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' The length test uses the key's own length: 11 for CATEGORIA1= to
                        ' CATEGORIA9=, and 12 for CATEGORIA10= and above. An empty value is
                        ' therefore detected for every key.
                        If cc.Length > TxtIntestazioni(x).Length Then
                            cc = cc.Substring(TxtIntestazioni(x).Length)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                ' The name is not trimmed. The line trim removes spaces only at
                                ' the outer ends, so "CATEGORIA1= Bar ;" keeps " Bar " with both
                                ' spaces.
                                categoria(x) = cc.Substring(0, (posizion - 1))
                            End If
                        End If
                    End If
                End If
            Next
            ' Departments are the largest section, and all 60 keys REPARTO1= to REPARTO60= must be
            ' present.
            For x = 0 To 59
                partite(x) = ""
                TxtIntestazioni(x) = "REPARTO" + (x + 1).ToString.Trim + "="
            Next
            For x = 0 To 59
                posizion = InStr(1, ConfigurazioneStr, TxtIntestazioni(x), CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' Departments locate "=" with IndexOf, so keys of any length
                        ' (REPARTO1= to REPARTO60=) are handled alike.
                        posizion = cc.IndexOf("=")
                        ' A bare "REPARTO5=" leaves cc empty, so partite(x) is "" on old firmware
                        ' and "/" on new firmware. Only the empty old-firmware value is skipped
                        ' when sending.
                        cc = cc.Substring(posizion + 1)
                        ' For "REPARTO3=Bar;1;22;" the value becomes "Bar/1/22/", or "Bar/1/22//"
                        ' on new firmware. No field is counted or checked here, and a value
                        ' without any ";" is accepted as it stands.
                        partite(x) = cc.Replace(";", "/")
                        ' New firmware expects one more trailing "/" on each department
                        ' command.
                        If ModelloNewFW = True Then
                            partite(x) = partite(x) + "/"
                        End If
                    End If
                End If
            Next
            ' Payment slots start empty, with bitmap "0". A PAGAMENTOn line with nothing after its
            ' "=" keeps these defaults, and the payment is still sent.
            For x = 0 To 19
                denominazioni(x) = ""
                pagamenti(x) = ""
                descPagamento(x) = ""
                percentPagamneto(x) = ""
                bitmap(x) = "0"
                naturaIVA(x) = ""
                TxtIntestazioni(x) = "PAGAMENTO" + (x + 1).ToString.Trim + "="
            Next
            For x = 0 To 19
                posizion = InStr(1, ConfigurazioneStr, TxtIntestazioni(x), CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' The payment fields are read by position, and each must end with ";".
                        ' Field 1 is the name, 2 the code, 3 is skipped, 4 the percentage, 5
                        ' the bitmap, 6 is skipped, 7 the description, 8 is skipped and 9 the
                        ' VAT nature.
                        If cc.Length > 11 Then
                            ' PAGAMENTO1= to PAGAMENTO9= are 11 characters, so for them Length >
                            ' 11 means a value follows. PAGAMENTO10= to PAGAMENTO20= are 12
                            ' characters. A bare line for one of those passes this test, leaves an
                            ' empty value and is then refused at the first ";" search.
                            posizion = cc.IndexOf("=")
                            cc = cc.Substring(posizion + 1)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                ' For "PAGAMENTO1=Cassa;CA;a;0;1;b;Cash;c;N;" the name is "Cassa",
                                ' the code "CA", the percentage "0", the bitmap "1", the
                                ' description "Cash" and the nature "N". The values a, b and c are
                                ' read past and dropped. None of these fields is trimmed.
                                denominazioni(x) = cc.Substring(0, (posizion - 1))
                                cc = cc.Substring(posizion)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    pagamenti(x) = cc.Substring(0, (posizion - 1))
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        cc = cc.Substring(posizion)
                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                        If posizion = 0 Then
                                            GoTo ErroreConfigurazione
                                        Else
                                            percentPagamneto(x) = cc.Substring(0, (posizion - 1))
                                            cc = cc.Substring(posizion)
                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                            If posizion = 0 Then
                                                GoTo ErroreConfigurazione
                                            Else
                                                bitmap(x) = cc.Substring(0, (posizion - 1))
                                                cc = cc.Substring(posizion)
                                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                If posizion = 0 Then
                                                    GoTo ErroreConfigurazione
                                                Else
                                                    ' Fields 6 and 8 are skipped in the same way. Each
                                                    ' skip still needs a ";" after the dropped value, so
                                                    ' a line that ends early refuses the file.
                                                    cc = cc.Substring(posizion)
                                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                    If posizion = 0 Then
                                                        GoTo ErroreConfigurazione
                                                    Else
                                                        descPagamento(x) = cc.Substring(0, (posizion - 1))
                                                        cc = cc.Substring(posizion)
                                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                        If posizion = 0 Then
                                                            GoTo ErroreConfigurazione
                                                        Else
                                                            cc = cc.Substring(posizion)
                                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                            If posizion = 0 Then
                                                                GoTo ErroreConfigurazione
                                                            Else
                                                                naturaIVA(x) = cc.Substring(0, (posizion - 1))
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Ten message keys, MESSAGGIO1= to MESSAGGIO10=, are all required, though at most one
            ' message is sent.
            Dim MsgCont(9), MsgStato(9) As String
            For x = 0 To 9
                MsgStato(x) = "0"
                MsgCont(x) = ""
                TxtIntestazioni(x) = "MESSAGGIO" + (x + 1).ToString.Trim + "="
            Next
            For x = 0 To 9
                posizion = InStr(1, ConfigurazioneStr, TxtIntestazioni(x), CompareMethod.Text)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = ConfigurazioneStr.Substring(posizion - 1)
                    posizion = InStr(1, cc, vbCrLf)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = cc.Substring(0, (posizion - 1)).Trim
                        ' MESSAGGIO1= to MESSAGGIO9= are 11 characters, so a bare line keeps state
                        ' "0" and empty text. MESSAGGIO10= is 12 characters, so a bare
                        ' MESSAGGIO10= line passes this test, then fails at the ";" search and
                        ' refuses the file.
                        If cc.Length > 11 Then
                            posizion = cc.IndexOf("=")
                            cc = cc.Substring(posizion + 1)
                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                            If posizion = 0 Then
                                GoTo ErroreConfigurazione
                            Else
                                ' For "MESSAGGIO2=1;Benvenuti;" the state is "1" and the text
                                ' "Benvenuti". Neither is trimmed, so "MESSAGGIO2= 1;..." gives
                                ' the state " 1", which refuses the file.
                                MsgStato(x) = cc.Substring(0, (posizion - 1))
                                cc = cc.Substring(posizion)
                                ' A message state other than "0" or "1" refuses the whole
                                ' file.
                                If MsgStato(x) <> "0" And MsgStato(x) <> "1" Then
                                    GoTo ErroreConfigurazione
                                Else
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        MsgCont(x) = cc.Substring(0, (posizion - 1))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' A scroll time of 10 is sent when the line carries no value.
            Dim tempo_scroll As String = "10"
            ' TEMPO_SCROLL= is 13 characters. Its value is trimmed and sent as given, with no
            ' range check.
            posizion = InStr(1, ConfigurazioneStr, "TEMPO_SCROLL=", CompareMethod.Text)
            If posizion = 0 Then
                GoTo ErroreConfigurazione
            Else
                cc = ConfigurazioneStr.Substring(posizion - 1)
                posizion = InStr(1, cc, vbCrLf)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = cc.Substring(0, (posizion - 1)).Trim
                    If cc.Length > 13 Then
                        cc = cc.Substring(13)
                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            tempo_scroll = cc.Substring(0, (posizion - 1)).Trim
                        End If
                    End If
                End If
            End If
            'Legge Data
            Dim Setting As String = "0"
            ' Setting defaults to "0" and goes into the message command alongside the text.
            posizion = InStr(1, ConfigurazioneStr, "DATA_ORA=", CompareMethod.Text)
            ' DATA_ORA= is 9 characters, matching the Substring(9) below. A bare key keeps Setting
            ' at "0".
            If posizion = 0 Then
                GoTo ErroreConfigurazione
            Else
                cc = ConfigurazioneStr.Substring(posizion - 1)
                posizion = InStr(1, cc, vbCrLf)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = cc.Substring(0, (posizion - 1)).Trim
                    If cc.Length > 9 Then
                        cc = cc.Substring(9)
                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            ' Setting is trimmed but not checked, so any text before the ";"
                            ' reaches the message command.
                            Setting = cc.Substring(0, (posizion - 1)).Trim
                        End If
                    End If
                End If
            End If

            ' Every parameter slot starts empty, so a bare key line such as "ECR_S=" sends empty
            ' fields in the S or & command.
            statoFlag = ""
            For x = 0 To 6
                paramS(x) = ""
            Next
            For x = 0 To 2
                paramECR(x) = ""
            Next
            riporto = ""
            For x = 0 To 8
                paramWLC(x) = ""
                paramPLC(x) = ""
            Next
            ' FLAG_S, MASSIMALI_S, ECR_S, WLC_S, PLC_S and PRINTER_S are all required. Any one
            ' of them missing refuses the file.
            posizion = InStr(1, ConfigurazioneStr, "FLAG_S=", CompareMethod.Text)
            If posizion = 0 Then
                GoTo ErroreConfigurazione
            Else
                cc = ConfigurazioneStr.Substring(posizion - 1)
                posizion = InStr(1, cc, vbCrLf)
                If posizion = 0 Then
                    GoTo ErroreConfigurazione
                Else
                    cc = cc.Substring(0, (posizion - 1)).Trim
                    ' FLAG_S= is 7 characters. Only its first field is kept, trimmed, as
                    ' statoFlag.
                    If cc.Length > 7 Then
                        cc = cc.Substring(7)
                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            statoFlag = cc.Substring(0, (posizion - 1)).Trim
                        End If
                    End If
                    ' The other parameter keys are searched only once FLAG_S= has been found with
                    ' a line break after it. A missing FLAG_S= is therefore reported before any of
                    ' the others is looked at.
                    posizion = InStr(1, ConfigurazioneStr, "MASSIMALI_S=", CompareMethod.Text)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = ConfigurazioneStr.Substring(posizion - 1)
                        posizion = InStr(1, cc, vbCrLf)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = cc.Substring(0, (posizion - 1)).Trim
                            ' MASSIMALI_S= is 12 characters. Once any value follows it, all seven
                            ' limits must be present, each followed by ";".
                            If cc.Length > 12 Then
                                cc = cc.Substring(12)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    ' For "MASSIMALI_S=1;99.999;3;4;5;6;7;" the limits are "1",
                                    ' then "99.99" after truncation, then "3" to "7".
                                    paramS(0) = cc.Substring(0, (posizion - 1)).Trim
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        paramS(1) = cc.Substring(0, (posizion - 1)).Trim
                                        cc = cc.Substring(posizion)
                                        testStringa = paramS(1)
                                        ' The second limit is truncated, not rounded, to two
                                        ' decimals. For example, "12.3456" becomes "12.34",
                                        ' while "12.3" is unchanged.
                                        posizion = testStringa.IndexOf(".")
                                        If posizion > -1 Then
                                            If testStringa.Length > (posizion + 3) Then
                                                paramS(1) = paramS(1).Substring(0, (posizion + 3))
                                            End If
                                        End If
                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                        If posizion = 0 Then
                                            GoTo ErroreConfigurazione
                                        Else
                                            paramS(2) = cc.Substring(0, (posizion - 1)).Trim
                                            cc = cc.Substring(posizion)
                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                            If posizion = 0 Then
                                                GoTo ErroreConfigurazione
                                            Else
                                                paramS(3) = cc.Substring(0, (posizion - 1)).Trim
                                                cc = cc.Substring(posizion)
                                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                If posizion = 0 Then
                                                    GoTo ErroreConfigurazione
                                                Else
                                                    paramS(4) = cc.Substring(0, (posizion - 1)).Trim
                                                    cc = cc.Substring(posizion)
                                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                    If posizion = 0 Then
                                                        GoTo ErroreConfigurazione
                                                    Else
                                                        paramS(5) = cc.Substring(0, (posizion - 1)).Trim
                                                        cc = cc.Substring(posizion)
                                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                        If posizion = 0 Then
                                                            GoTo ErroreConfigurazione
                                                        Else
                                                            paramS(6) = cc.Substring(0, (posizion - 1)).Trim
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    posizion = InStr(1, ConfigurazioneStr, "ECR_S=", CompareMethod.Text)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = ConfigurazioneStr.Substring(posizion - 1)
                        posizion = InStr(1, cc, vbCrLf)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = cc.Substring(0, (posizion - 1)).Trim
                            ' ECR_S= is 6 characters and carries three fields. The first two go
                            ' into both parameter commands, and the third only into the
                            ' old-firmware S command.
                            If cc.Length > 6 Then
                                cc = cc.Substring(6)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    paramECR(0) = cc.Substring(0, (posizion - 1)).Trim
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        paramECR(1) = cc.Substring(0, (posizion - 1)).Trim
                                        cc = cc.Substring(posizion)
                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                        If posizion = 0 Then
                                            GoTo ErroreConfigurazione
                                        Else
                                            paramECR(2) = cc.Substring(0, (posizion - 1)).Trim
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    posizion = InStr(1, ConfigurazioneStr, "WLC_S=", CompareMethod.Text)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = ConfigurazioneStr.Substring(posizion - 1)
                        posizion = InStr(1, cc, vbCrLf)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = cc.Substring(0, (posizion - 1)).Trim
                            ' WLC_S= is 6 characters and needs nine fields. All nine go into the
                            ' old-firmware S command and none into the new-firmware & command.
                            If cc.Length > 6 Then
                                cc = cc.Substring(6)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    paramWLC(0) = cc.Substring(0, (posizion - 1)).Trim
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        paramWLC(1) = cc.Substring(0, (posizion - 1)).Trim
                                        cc = cc.Substring(posizion)
                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                        If posizion = 0 Then
                                            GoTo ErroreConfigurazione
                                        Else
                                            paramWLC(2) = cc.Substring(0, (posizion - 1)).Trim
                                            cc = cc.Substring(posizion)
                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                            If posizion = 0 Then
                                                GoTo ErroreConfigurazione
                                            Else
                                                paramWLC(3) = cc.Substring(0, (posizion - 1)).Trim
                                                cc = cc.Substring(posizion)
                                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                If posizion = 0 Then
                                                    GoTo ErroreConfigurazione
                                                Else
                                                    paramWLC(4) = cc.Substring(0, (posizion - 1)).Trim
                                                    cc = cc.Substring(posizion)
                                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                    If posizion = 0 Then
                                                        GoTo ErroreConfigurazione
                                                    Else
                                                        paramWLC(5) = cc.Substring(0, (posizion - 1)).Trim
                                                        cc = cc.Substring(posizion)
                                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                        If posizion = 0 Then
                                                            GoTo ErroreConfigurazione
                                                        Else
                                                            paramWLC(6) = cc.Substring(0, (posizion - 1)).Trim
                                                            cc = cc.Substring(posizion)
                                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                            If posizion = 0 Then
                                                                GoTo ErroreConfigurazione
                                                            Else
                                                                paramWLC(7) = cc.Substring(0, (posizion - 1)).Trim
                                                                cc = cc.Substring(posizion)
                                                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                                If posizion = 0 Then
                                                                    GoTo ErroreConfigurazione
                                                                Else
                                                                    paramWLC(8) = cc.Substring(0, (posizion - 1)).Trim
                                                                    cc = cc.Substring(posizion)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    posizion = InStr(1, ConfigurazioneStr, "PLC_S=", CompareMethod.Text)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = ConfigurazioneStr.Substring(posizion - 1)
                        posizion = InStr(1, cc, vbCrLf)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = cc.Substring(0, (posizion - 1)).Trim
                            ' PLC_S= also needs nine fields, which are used in the same way as
                            ' those of WLC_S.
                            If cc.Length > 6 Then
                                cc = cc.Substring(6)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    paramPLC(0) = cc.Substring(0, (posizion - 1)).Trim
                                    cc = cc.Substring(posizion)
                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                    If posizion = 0 Then
                                        GoTo ErroreConfigurazione
                                    Else
                                        paramPLC(1) = cc.Substring(0, (posizion - 1)).Trim
                                        cc = cc.Substring(posizion)
                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                        If posizion = 0 Then
                                            GoTo ErroreConfigurazione
                                        Else
                                            paramPLC(2) = cc.Substring(0, (posizion - 1)).Trim
                                            cc = cc.Substring(posizion)
                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                            If posizion = 0 Then
                                                GoTo ErroreConfigurazione
                                            Else
                                                paramPLC(3) = cc.Substring(0, (posizion - 1)).Trim
                                                cc = cc.Substring(posizion)
                                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                If posizion = 0 Then
                                                    GoTo ErroreConfigurazione
                                                Else
                                                    paramPLC(4) = cc.Substring(0, (posizion - 1)).Trim
                                                    cc = cc.Substring(posizion)
                                                    posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                    If posizion = 0 Then
                                                        GoTo ErroreConfigurazione
                                                    Else
                                                        paramPLC(5) = cc.Substring(0, (posizion - 1)).Trim
                                                        cc = cc.Substring(posizion)
                                                        posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                        If posizion = 0 Then
                                                            GoTo ErroreConfigurazione
                                                        Else
                                                            paramPLC(6) = cc.Substring(0, (posizion - 1)).Trim
                                                            cc = cc.Substring(posizion)
                                                            posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                            If posizion = 0 Then
                                                                GoTo ErroreConfigurazione
                                                            Else
                                                                paramPLC(7) = cc.Substring(0, (posizion - 1)).Trim
                                                                cc = cc.Substring(posizion)
                                                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                                                If posizion = 0 Then
                                                                    GoTo ErroreConfigurazione
                                                                Else
                                                                    paramPLC(8) = cc.Substring(0, (posizion - 1)).Trim
                                                                    cc = cc.Substring(posizion)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    posizion = InStr(1, ConfigurazioneStr, "PRINTER_S=", CompareMethod.Text)
                    If posizion = 0 Then
                        GoTo ErroreConfigurazione
                    Else
                        cc = ConfigurazioneStr.Substring(posizion - 1)
                        posizion = InStr(1, cc, vbCrLf)
                        If posizion = 0 Then
                            GoTo ErroreConfigurazione
                        Else
                            cc = cc.Substring(0, (posizion - 1)).Trim
                            ' PRINTER_S= is 10 characters. Only its first field is kept, as
                            ' riporto, which both the S and & commands send.
                            If cc.Length > 10 Then
                                cc = cc.Substring(10)
                                posizion = InStr(1, cc, ";", CompareMethod.Text)
                                If posizion = 0 Then
                                    GoTo ErroreConfigurazione
                                Else
                                    riporto = cc.Substring(0, (posizion - 1)).Trim
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' None of the lookups from here to the Ethernet prompt can refuse the file. DHCP, IP
            ' STAMPANTE and ETHERNET are plain text searches, and a missing entry simply keeps its
            ' default.
            IPEthernet = ""
            Dim IPstatico As String = "0.0.0.0"
            Dim IPstaticoString As String = ""
            ' "DHCP" is searched case-sensitively at its first occurrence, with no "=" in the
            ' key. The value is what follows the first "=" before the next CR.
            posizion = ConfigurazioneStr.IndexOf("DHCP")
            If posizion > -1 Then
                IPstaticoString = ConfigurazioneStr.Substring(posizion + 4)
                ' The value is cut at CR rather than CRLF, which is enough to keep it from running
                ' into the next line.
                posizion = IPstaticoString.IndexOf(ControlChars.Cr)
                If posizion > -1 Then
                    IPstaticoString = IPstaticoString.Substring(0, posizion)
                    posizion = IPstaticoString.IndexOf("=")
                    If posizion > -1 Then
                        IPstaticoString = IPstaticoString.Substring(posizion + 1).Trim
                        If IPstaticoString = "0" Then
                            posizion = ConfigurazioneStr.IndexOf("IP STAMPANTE")
                            If posizion > -1 Then
                                ' Substring(posizion + 12) skips the 12 characters of "IP
                                ' STAMPANTE". This search is case-sensitive as well.
                                IPstaticoString = ConfigurazioneStr.Substring(posizion + 12)
                                posizion = IPstaticoString.IndexOf(ControlChars.Cr)
                                If posizion > -1 Then
                                    IPstaticoString = IPstaticoString.Substring(0, posizion)
                                    posizion = IPstaticoString.IndexOf("=")
                                    If posizion > -1 Then
                                        IPstatico = IPstaticoString.Substring(posizion + 1).Trim
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' IPEthernet is whatever follows the first "=" after the first "ETHERNET", up to
            ' CRLF. When the word is absent it stays empty, and the Ethernet command is still
            ' sent.
            posizion = ConfigurazioneStr.IndexOf("ETHERNET")
            If posizion > -1 Then
                ' Substring(posizion + 8) skips the 8 characters of "ETHERNET". cc is not cut at
                ' the line end before the "=" search, so if the ETHERNET line has no "=", the
                ' first "=" on a later line is used.
                cc = ConfigurazioneStr.Substring(posizion + 8)
                posizion = cc.IndexOf("=")
                If posizion > -1 Then
                    cc = cc.Substring(posizion + 1)
                    posizion = cc.IndexOf(vbCrLf)
                    If posizion > -1 Then
                        ' The value is trimmed and otherwise kept as read. Its "/"-separated
                        ' layout is what the static IP replacement below works on.
                        IPEthernet = cc.Substring(0, posizion).Trim
                    End If
                End If
            End If

            ' The prompt appears only when DHCP is "0" and an IP STAMPANTE value was found. Its
            ' text is shown to the user as read.
            If IPstatico <> "0.0.0.0" Then
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath + "\audio\RICHIESTA CONFERMA.wav")
                End If
                Dim risp1818 As MsgBoxResult = MsgBox("ATTENZIONE!! Nel file di configurazione è presente l'IP statico " + IPstatico + ". Si vuole impostare l'IP della RT con questo IP statico? Premere SI per aggiornare l'IP della RT, premere NO per lasciare invariato l'IP della RT.", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Richiesta di Conferma")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                ' Answering No keeps IPEthernet exactly as read. The static IP from the file is
                ' then ignored, and the Ethernet command still goes out at the end.
                If risp1818 = MsgBoxResult.Yes Then
                    Dim ipPT1 As String = ""
                    Dim ipPT2 As String = ""
                    ' The fourth "/"-separated field of the Ethernet string is replaced by the
                    ' static IP. For example, "a/b/c/d/e/" becomes "a/b/c/NEW/e/". The string
                    ' needs at least four "/".
                    posizion = IPEthernet.IndexOf("/")
                    ' Each IndexOf finds the next "/" in the remaining text. ipPT1 collects the
                    ' first three fields with their separators, and the last cut drops the fourth
                    ' field before the static IP takes its place.
                    ipPT1 = IPEthernet.Substring(0, posizion) + "/"
                    ipPT2 = IPEthernet.Substring(posizion + 1)
                    posizion = ipPT2.IndexOf("/")
                    ipPT1 = ipPT1 + ipPT2.Substring(0, posizion) + "/"
                    ipPT2 = ipPT2.Substring(posizion + 1)
                    posizion = ipPT2.IndexOf("/")
                    ipPT1 = ipPT1 + ipPT2.Substring(0, posizion) + "/"
                    ipPT2 = ipPT2.Substring(posizion + 1)
                    posizion = ipPT2.IndexOf("/")
                    ipPT2 = ipPT2.Substring(posizion + 1)
                    IPEthernet = ipPT1 + IPstatico + "/" + ipPT2
                End If
            End If

            ' ivaStringetta is cleared before the first send. From here on, each step overwrites
            ' it with the code of its latest reply.
            ivaStringetta = ""
            ' From here on, every value has been parsed and checked. Everything below only
            ' sends commands.
            Label242.Text = "Invio Intestazioni in corso..."
            ' DoEvents lets the form repaint Label242 before the send blocks. This method updates
            ' the form directly and waits on each reply, so without it the new status text would
            ' not be painted until later.
            My.Application.DoEvents()
            ' Each of the 8 header lines goes out as its flag followed by its text. Header
            ' texts keep their leading spaces.
            Comando = "H/" + pHeaderF(0).ToString.Trim + "/" + pHeader(0) + "/" + pHeaderF(1).ToString.Trim + "/" + pHeader(1) + "/" + pHeaderF(2).ToString.Trim + "/" + pHeader(2) + "/" + pHeaderF(3).ToString.Trim + "/" + pHeader(3) + "/" + pHeaderF(4).ToString.Trim + "/" + pHeader(4) + "/" + pHeaderF(5).ToString.Trim + "/" + pHeader(5) + "/" + pHeaderF(6).ToString.Trim + "/" + pHeader(6) + "/" + pHeaderF(7).ToString.Trim + "/" + pHeader(7) + "/"
            ' Each header is sent as its flag followed by its text. With all defaults, every pair
            ' is "0//", so a file with eight empty headers sends "H/0//0//0//0//0//0//0//0//".
            K2 = 10
' Every send step below follows this pattern. K2 starts at 10, and each "1A" reply waits 50 ms and
' jumps back to this label. A command therefore goes out at most 11 times, with about half a
' second of waiting in total, before the busy code is reported through Fine. The Dim sits on the
' label line, so each jump back runs it again and the result flag starts False on every try. A
' CommType outside 1 to 4 leaves the flag False, and the step ends in FineErrore.
frag1:          Dim rit2 As Boolean = False
            ' Each step calls exactly one of the four send functions, chosen by CommType 1 to 4. A
            ' True return leads to reading the reply code from RitornaCom, and a False return
            ' leads to FineErrore.
            If CommType = 1 Then
                rit2 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit2 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit2 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit2 = InviaUnoTCP_DCR(Comando)
            End If
            ' False means there is no reply code to inspect, so the step goes to FineErrore, which
            ' shows a generic message, rather than to Fine.
            If rit2 = False Then
                GoTo FineErrore
            End If
            ' Only the first two characters of RitornaCom are used as the reply code, and the rest
            ' of the reply is ignored at this step.
            ivaStringetta = RitornaCom.Substring(0, 2)
            ' For headers, both "00" and "31" count as accepted.
            If ivaStringetta = "00" Or ivaStringetta = "31" Then
                ' frPagamenti is the label where the footer step starts. The payments themselves
                ' are sent much later.
                GoTo frPagamenti
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag1
                End If
            ElseIf ivaStringetta = "10" Then
                Me.Cursor = Cursors.Default
                Panel28.Visible = False
                Label242.Text = ""
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Invio intestazioni a stampante non riuscito! E' necessario prima effettuare la chiusura fiscale (azzeramento). L'invio della configurazione è annullato.", MsgBoxStyle.Critical, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                LockKey = False
                TastoSeloTec = 0
                SettaColoreTastiTec()
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            End If
            ' Any other reply code ends the upload through Fine, which reports it.
            GoTo Fine
frPagamenti:
            Label242.Text = "Invio Footer in corso..."
            My.Application.DoEvents()
            ' Each footer line is sent as its flag, its text and its third value.
            Comando = "#/" + pFooterF(0).ToString.Trim + "/" + pFooter(0) + "/" + pFooterC(0).ToString.Trim + "/" + pFooterF(1).ToString.Trim + "/" + pFooter(1) + "/" + pFooterC(1).ToString.Trim + "/" + pFooterF(2).ToString.Trim + "/" + pFooter(2) + "/" + pFooterC(2).ToString.Trim + "/" + pFooterF(3).ToString.Trim + "/" + pFooter(3) + "/" + pFooterC(3).ToString.Trim + "/" + pFooterF(4).ToString.Trim + "/" + pFooter(4) + "/" + pFooterC(4).ToString.Trim + "/" + pFooterF(5).ToString.Trim + "/" + pFooter(5) + "/" + pFooterC(5).ToString.Trim + "/"
            ' Each footer line is sent as flag, text, third value. With the defaults, an empty
            ' footer line becomes "0//0/".
            K2 = 10
frag2:          Dim rit3 As Boolean = False
            If CommType = 1 Then
                rit3 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit3 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit3 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit3 = InviaUnoTCP_DCR(Comando)
            End If
            If rit3 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            ' For the footer, only "00" counts as success. "31" is accepted for headers alone.
            If ivaStringetta = "00" Then
                ' Only "00" leads on to the company-name step. Any other reply, apart from a
                ' retried "1A", falls to the GoTo Fine below.
                GoTo frDenominazione
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag2
                End If
            End If
            ' The footer step has no special "10" case. Every reply other than "00" or a retried
            ' "1A" ends in Fine.
            GoTo Fine
frDenominazione:
            Label242.Text = "Invio Configurazione Denominazione in corso..."
            My.Application.DoEvents()
            ' txtdenomina sits between fixed runs of empty fields, and the number of "/" on each
            ' side sets its position. The literal must keep exactly these separators. With no
            ' value in the file, "000000000000" is sent.
            Comando = "\/20////" + txtdenomina + "///////////////"
            K2 = 10
frag3:          Dim rit4 As Boolean = False
            If CommType = 1 Then
                rit4 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit4 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit4 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit4 = InviaUnoTCP_DCR(Comando)
            End If
            If rit4 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                ' A "00" reply to the company-name command moves on to the rates at itsNOP.
                GoTo itsNOP
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag3
                End If
            End If
            GoTo Fine
' itsNOP is reached only through the "00" branch above. Both firmware families send their rates
' from here, though the command is built differently.
itsNOP:         Label242.Text = "Invio Aliquote IVA in corso..."
            My.Application.DoEvents()
            ' On old firmware, each rate has comma decimals turned into dots and "/" turned
            ' into cTilde, because "/" separates the fields of the command. ".00" is added
            ' when the rate has no dot and is shorter than 3 characters. For example, "10"
            ' becomes "10.00", "4,5" becomes "4.5" and "100" stays "100".
            If ModelloNewFW = False Then
                ' For Aliquote(0) = " 4,5 " the trim gives "4,5", the comma becomes a dot, and
                ' "4.5" already has a dot, so it gets no padding. An empty rate skips both Replace
                ' calls and is then padded to ".00" by the rule below.
                s1 = Aliquote(0).ToString.Trim
                If s1.Length > 0 Then
                    s1 = Replace(s1, ",", ".")
                End If
                If s1.Length > 0 Then
                    s1 = Replace(s1, "/", cTilde)
                End If
                s2 = Aliquote(1).ToString.Trim
                If s2.Length > 0 Then
                    s2 = Replace(s2, ",", ".")
                End If
                If s2.Length > 0 Then
                    s2 = Replace(s2, "/", cTilde)
                End If
                s3 = Aliquote(2).ToString.Trim
                If s3.Length > 0 Then
                    s3 = Replace(s3, ",", ".")
                End If
                If s3.Length > 0 Then
                    s3 = Replace(s3, "/", cTilde)
                End If
                s4 = Aliquote(3).ToString.Trim
                If s4.Length > 0 Then
                    s4 = Replace(s4, ",", ".")
                End If
                If s4.Length > 0 Then
                    s4 = Replace(s4, "/", cTilde)
                End If
                CmpA2 = Aliquote(4).ToString.Trim
                If CmpA2.Length > 0 Then
                    CmpA2 = Replace(CmpA2, ",", ".")
                End If
                If CmpA2.Length > 0 Then
                    CmpA2 = Replace(CmpA2, "/", cTilde)
                End If
                ' InStr returns 0 when there is no dot. Together with the length test, only one-
                ' or two-character rates such as "4" or "22" get ".00" added.
                posizion = InStr(1, s1, ".", CompareMethod.Text)
                If posizion = 0 And s1.Length < 3 Then
                    s1 = s1 + ".00"
                End If
                posizion = InStr(1, s2, ".", CompareMethod.Text)
                If posizion = 0 And s2.Length < 3 Then
                    s2 = s2 + ".00"
                End If
                posizion = InStr(1, s3, ".", CompareMethod.Text)
                If posizion = 0 And s3.Length < 3 Then
                    s3 = s3 + ".00"
                End If
                posizion = InStr(1, s4, ".", CompareMethod.Text)
                If posizion = 0 And s4.Length < 3 Then
                    s4 = s4 + ".00"
                End If
                posizion = InStr(1, CmpA2, ".", CompareMethod.Text)
                If posizion = 0 And CmpA2.Length < 3 Then
                    CmpA2 = CmpA2 + ".00"
                End If
                K2 = 10
                ' With rates 22, 10, 4, 0 and 0 the command becomes
                ' "b/22.00/10.00/4.00/0.00/0.00/".
                Comando = "b/" + s1 + "/" + s2 + "/" + s3 + "/" + s4 + "/" + CmpA2 + "/"
            Else
                K2 = 10
                ' On new firmware, Aliquote(0) already holds all 36 fields joined with "/" and
                ' a trailing "/".
                Comando = "b/" + Aliquote(0)
            End If
frag4:          Dim rit5 As Boolean = False
            If CommType = 1 Then
                rit5 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit5 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit5 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit5 = InviaUnoTCP_DCR(Comando)
            End If
            If rit5 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            ' For the rates, both "00" and "17" lead on to OKB. A "10" reply stops the upload with
            ' its own message.
            If ivaStringetta = "00" Then
                GoTo OKB
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag4
                End If
            ElseIf ivaStringetta = "10" Then
                Me.Cursor = Cursors.Default
                Panel28.Visible = False
                Label242.Text = ""
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Invio aliquote IVA alla stampante non riuscito! E' necessario prima effettuare la chiusura fiscale (azzeramento). L'invio della configurazione è annullato.", MsgBoxStyle.Critical, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                LockKey = False
                TastoSeloTec = 0
                SettaColoreTastiTec()
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            ElseIf ivaStringetta = "17" Then
                GoTo OKB
            End If
            GoTo Fine
' New firmware sends no separate ventilation command; its rates and related fields all went in the
' single "b/" command.
OKB:            If ModelloNewFW = True Then
                ' On new firmware this jumps past the ventilation command straight to the rounding
                ' step at Mara.
                GoTo Mara
            End If
            ' The ventilation step runs only on old firmware.
            Label242.Text = "Invio Configurazione Ventilazione IVA in corso..."
            My.Application.DoEvents()
            ' The ventilation setting sent on old firmware, where venti defaults to
            ' "000100000".
            Comando = "\/16/1///////////" + venti + "//////"
            K2 = 10
frag5:          Dim rit6 As Boolean = False
            If CommType = 1 Then
                rit6 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit6 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit6 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit6 = InviaUnoTCP_DCR(Comando)
            End If
            If rit6 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                ' A "00" reply moves on to rounding. Ventilation has no "10" or "17" special case.
                GoTo Mara
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag5
                End If
            End If
            GoTo Fine
' Mara is the rounding step, reached by both firmware families. ArrosConf is always "0" or "1"
' here, since parsing replaced anything else with "0".
Mara:           Label242.Text = "Invio Configurazione Arrotondamento centesimi in corso..."
            My.Application.DoEvents()
            ' ArrosConf sits right after the sub-code, followed by a fixed run of fields that is
            ' sent the same way on every upload.
            Comando = "\/96/" + ArrosConf + "///1234567890////////////////"
            K2 = 10
fragErr:        Dim ritErr As Boolean = False
            If CommType = 1 Then
                ritErr = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                ritErr = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                ritErr = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                ritErr = InviaUnoTCP_DCR(Comando)
            End If
            ' A transport failure still ends the upload here, even though a non-busy reply code
            ' for this step is not checked.
            If ritErr = False Then
                GoTo FineErrore
            End If
            ' For the rounding step, only a busy reply is retried. Any other reply, error
            ' codes included, is not checked, and the upload falls through to the ATECO codes.
            ivaStringetta = RitornaCom.Substring(0, 2)
            ' With a busy reply and retries left, the same rounding command is sent again. Once
            ' any other reply arrives, the code continues at FineErr below.
            If ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo fragErr
                End If
            End If
' FineErr is reached only by falling through from the rounding step; no GoTo targets it. The ATECO
' step starts here for both firmware families.
FineErr:
            Label242.Text = "Invio Configurazione Codici ATECO in corso..."
            My.Application.DoEvents()
            ' On new firmware, ATECODICI already holds 24 interleaved code and description
            ' fields ending in "/", so no padding is added.
            If ModelloNewFW = False Then
                ' Old firmware sends the codes alone under sub-code 21, and the descriptions and
                ' rates follow in sub-codes 22 and 23. The run of "/" after the list completes the
                ' command's field count.
                Comando = "\/21////" + ATECODICI + "//////////////"
            Else
                Comando = "\/21/" + ATECODICI
            End If
            K2 = 10
frag34:         Dim rit35 As Boolean = False
            If CommType = 1 Then
                rit35 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit35 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit35 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit35 = InviaUnoTCP_DCR(Comando)
            End If
            If rit35 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            ' A "00" moves on to FineErr44, where new firmware leaves the ATECO commands.
            If ivaStringetta = "00" Then
                GoTo FineErr44
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag34
                End If
            End If
            GoTo Fine
FineErr44:
            ' On new firmware, codes and descriptions went together in sub-command 21, so
            ' sub-commands 22 to 31 are skipped.
            If ModelloNewFW = True Then
                GoTo frPostazione
            End If
            ' Sub-code 22 carries the descriptions, in the same layout as the codes in sub-code
            ' 21.
            Comando = "\/22////" + ATECODESCRIZIONI + "//////////////"
            K2 = 10
frag341:        Dim rit351 As Boolean = False
            If CommType = 1 Then
                rit351 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit351 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit351 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit351 = InviaUnoTCP_DCR(Comando)
            End If
            If rit351 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo FineErr45
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag341
                End If
            End If
            GoTo Fine
FineErr45:
            ' Sub-code 23 carries the ATECO rates, again in the same layout.
            Comando = "\/23////" + ATECOALIQUOTE + "//////////////"
            K2 = 10
frag342:        Dim rit352 As Boolean = False
            If CommType = 1 Then
                rit352 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit352 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit352 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit352 = InviaUnoTCP_DCR(Comando)
            End If
            If rit352 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo FineErr46
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag342
                End If
            End If
            GoTo Fine
FineErr46:
            ' Only on HYDRA and EDOPLUS models is the live device firmware (VersioneFW, not
            ' the version in the file) checked before the natura and ventilation ATECO
            ' commands are sent. ConfVersioneFW is reused here and no longer holds the file's
            ' version. All other models always get these commands.
            If Modello.ToUpper.Contains("HYDRA") = True Then
                ' VersioneFW is the version reported for the connected device. It is copied into
                ' ConfVersioneFW so that the digit extraction below can cut it down.
                ConfVersioneFW = VersioneFW
                Dim VFWHydra As Integer = 0
                Dim xFW As Integer = 0
                Dim VFW As String = ""
                Dim c1 As String = "0123456789"
                ' IndexOf with a string is case-sensitive, so only an uppercase "F" starts the
                ' digits, and everything after the first "F" is scanned.
                Dim posFW As Integer = ConfVersioneFW.IndexOf("F")
                If posFW > -1 Then
                    ConfVersioneFW = ConfVersioneFW.Substring(posFW + 1)
                    ' Only the digits are kept, in their order. "F6.8.2" yields "682", and
                    ' "F06-82" yields "0682".
                    For xFW = 0 To (ConfVersioneFW.Length - 1)
                        posFW = c1.IndexOf(ConfVersioneFW.Substring(xFW, 1))
                        If posFW > -1 Then
                            VFW = VFW + ConfVersioneFW.Substring(xFW, 1)
                        End If
                    Next
                    ' The digits after the marker are normalised to four. A leading zero is
                    ' removed through the integer conversion, two digits get "00" appended,
                    ' and three digits get a "0" before the last one. For example, "F12" gives
                    ' 1200, "F682" gives 6802 and "F6820" gives 6820.
                    If VFW.Length > 0 Then
                        If VFW.Substring(0, 1) = "0" Then
                            ' The integer round trip strips leading zeros. "0682" becomes "682",
                            ' which the three-digit rule below turns into "6802". A single digit
                            ' left after stripping, such as "5" from "05", stays 5.
                            VFW = Convert.ToInt32(VFW).ToString.Trim
                        End If
                        If VFW.Length = 2 Then
                            VFW = VFW + "00"
                        End If
                        ' Digit strings of length 1 or of 4 and more are used unchanged, so
                        ' "12345" compares as 12345.
                        If VFW.Length = 3 Then
                            VFW = VFW.Substring(0, 2) + "0" + VFW.Substring(2, 1)
                        End If
                        VFWHydra = Convert.ToInt32(VFW)
                    End If
                End If
                ' Below 6820 the natura and ventilation ATECO commands (sub-codes 25 to 31)
                ' are skipped and sending resumes at the categories. A version string without
                ' "F" leaves VFWHydra at 0, so it is skipped too.
                If VFWHydra < 6820 Then
                    GoTo frPostazione
                End If
            ElseIf Modello.ToUpper.Contains("EDOPLUS") = True Then
                ' EDOPLUS uses the same digit normalisation as HYDRA, but starts at the first
                ' uppercase "T" and compares the result against 8604.
                ConfVersioneFW = VersioneFW
                Dim VFWEdoPlus As Integer = 0
                Dim xFW As Integer = 0
                Dim VFW As String = ""
                Dim c1 As String = "0123456789"
                Dim posFW As Integer = ConfVersioneFW.IndexOf("T")
                If posFW > -1 Then
                    ConfVersioneFW = ConfVersioneFW.Substring(posFW + 1)
                    For xFW = 0 To (ConfVersioneFW.Length - 1)
                        posFW = c1.IndexOf(ConfVersioneFW.Substring(xFW, 1))
                        If posFW > -1 Then
                            VFW = VFW + ConfVersioneFW.Substring(xFW, 1)
                        End If
                    Next
                    If VFW.Length > 0 Then
                        If VFW.Substring(0, 1) = "0" Then
                            VFW = Convert.ToInt32(VFW).ToString.Trim
                        End If
                        If VFW.Length = 2 Then
                            VFW = VFW + "00"
                        End If
                        If VFW.Length = 3 Then
                            VFW = VFW.Substring(0, 2) + "0" + VFW.Substring(2, 1)
                        End If
                        VFWEdoPlus = Convert.ToInt32(VFW)
                    End If
                    ' This threshold check sits inside the "T" test. An EDOPLUS version string
                    ' without "T" is never compared and falls through to sending the natura
                    ' commands, which is the opposite of the HYDRA case without "F".
                    If VFWEdoPlus < 8604 Then
                        GoTo frPostazione
                    End If
                End If
            End If
            ' From here, the natura and ventilation ATECO lists go out in six commands, each with
            ' its own busy retry. A reply other than "00" at any of them ends in Fine.
            Comando = "\/25////" + ATECOCODICINATURA + "/////////////"
            ' AURA models number these sub-commands one higher: 25 becomes 26, 27 becomes 28,
            ' 29 becomes 30, and the ventilation codes 26, 28 and 30 become 27, 29 and 31. The
            ' two schemes overlap. For example, 26 is the ventilation code elsewhere but the
            ' natura code on AURA, so each command needs its own model check.
            If Modello.ToUpper.Contains("AURA") = True Then
                Comando = "\/26////" + ATECOCODICINATURA + "/////////////"
            End If
            K2 = 10
frag347:        Dim rit357 As Boolean = False
            If CommType = 1 Then
                rit357 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit357 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit357 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit357 = InviaUnoTCP_DCR(Comando)
            End If
            If rit357 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                ' A "00" moves on to the natura descriptions.
                GoTo FineErr47
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag347
                End If
            End If
            GoTo Fine
FineErr47:
            ' Natura descriptions go under sub-code 27, or 28 on AURA.
            Comando = "\/27////" + ATECODESCRIZIONINATURA + "/////////////"
            If Modello.ToUpper.Contains("AURA") = True Then
                Comando = "\/28////" + ATECODESCRIZIONINATURA + "/////////////"
            End If
            K2 = 10
frag348:        Dim rit358 As Boolean = False
            If CommType = 1 Then
                rit358 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit358 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit358 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit358 = InviaUnoTCP_DCR(Comando)
            End If
            If rit358 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo FineErr48
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag348
                End If
            End If
            GoTo Fine
FineErr48:
            ' Natura values go under sub-code 29, or 30 on AURA.
            Comando = "\/29////" + ATECONATURA + "/////////////"
            If Modello.ToUpper.Contains("AURA") = True Then
                Comando = "\/30////" + ATECONATURA + "/////////////"
            End If
            K2 = 10
frag349:        Dim rit359 As Boolean = False
            If CommType = 1 Then
                rit359 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit359 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit359 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit359 = InviaUnoTCP_DCR(Comando)
            End If
            If rit359 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo FineErr49
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag349
                End If
            End If
            GoTo Fine
FineErr49:
            ' The ventilation code goes under sub-code 26, or 27 on AURA.
            Comando = "\/26////" + ATECOCODICEVENTILAZIONE + "//////////////////"
            If Modello.ToUpper.Contains("AURA") = True Then
                Comando = "\/27////" + ATECOCODICEVENTILAZIONE + "//////////////////"
            End If
            K2 = 10
frag350:        Dim rit360 As Boolean = False
            If CommType = 1 Then
                rit360 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit360 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit360 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit360 = InviaUnoTCP_DCR(Comando)
            End If
            If rit360 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo FineErr50
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag350
                End If
            End If
            GoTo Fine
FineErr50:
            ' The ventilation description goes under sub-code 28, or 29 on AURA.
            Comando = "\/28////" + ATECODESCRIZIONEVENTILAZIONE + "//////////////////"
            If Modello.ToUpper.Contains("AURA") = True Then
                Comando = "\/29////" + ATECODESCRIZIONEVENTILAZIONE + "//////////////////"
            End If
            K2 = 10
frag351:        Dim rit361 As Boolean = False
            If CommType = 1 Then
                rit361 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit361 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit361 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit361 = InviaUnoTCP_DCR(Comando)
            End If
            If rit361 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo FineErr51
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag351
                End If
            End If
            GoTo Fine
FineErr51:
            ' The ventilation value goes under sub-code 30, or 31 on AURA. This is the last ATECO
            ' command.
            Comando = "\/30////" + ATECOVENTILAZIONE + "//////////////////"
            If Modello.ToUpper.Contains("AURA") = True Then
                Comando = "\/31////" + ATECOVENTILAZIONE + "//////////////////"
            End If
            K2 = 10
frag352:        Dim rit362 As Boolean = False
            If CommType = 1 Then
                rit362 = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit362 = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit362 = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit362 = InviaUnoTCP_DCR(Comando)
            End If
            If rit362 = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                ' After the last ATECO command, the upload joins the other paths at frPostazione.
                GoTo frPostazione
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag352
                End If
            End If
            GoTo Fine
' frPostazione is where the categories start. It is reached from the last ATECO command, from the
' new-firmware shortcut, and from the HYDRA and EDOPLUS version checks.
frPostazione:
            Label242.Text = "Invio Categorie in corso..."
            My.Application.DoEvents()
            ' K2 is reset for every category, so each one gets its own 10 retries. Empty
            ' categories send no command.
            For x = 0 To 19
                K2 = 10
                TestoCategoria = categoria(x)
                ' A category whose key line has nothing after its "=" sends no command for its
                ' number.
                If TestoCategoria.Length > 0 Then
                    ' The text is cut to 20 characters before "/" is replaced, because "/"
                    ' separates the fields of the R command.
                    If TestoCategoria.Length > 20 Then
                        TestoCategoria = TestoCategoria.Substring(0, 20)
                    End If
                    If TestoCategoria.Length > 0 Then
                        TestoCategoria = Replace(TestoCategoria, "/", cTilde)
                    End If
                    ' Categories are numbered from 1, matching their keys CATEGORIA1 to
                    ' CATEGORIA20.
                    Comando = "R/" + (x + 1).ToString.Trim + "/" + TestoCategoria + "/"
' The Dim on the label line runs again on each jump back, so rit9 starts False on every retry.
frag8:                  Dim rit9 As Boolean = False
                    If CommType = 1 Then
                        rit9 = InviaUnoRS232(Comando)
                    ElseIf CommType = 2 Then
                        rit9 = InviaUnoUDP(Comando)
                    ElseIf CommType = 3 Then
                        rit9 = InviaUnoTCP(Comando)
                    ElseIf CommType = 4 Then
                        rit9 = InviaUnoTCP_DCR(Comando)
                    End If
                    If rit9 = False Then
                        GoTo FineErrore
                    End If
                    ivaStringetta = RitornaCom.Substring(0, 2)
                    ' A busy reply jumps back to frag8 within the same pass of the For loop. x,
                    ' and with it the category number in Comando, stays the same during the
                    ' retries.
                    If ivaStringetta = "1A" Then
                        If K2 = 0 Then
                            GoTo Fine
                        Else
                            K2 = K2 - 1
                            Thread.Sleep(50)
                            GoTo frag8
                        End If
                    End If
                    ' Categories and departments use the same reply handling: "1A" retries, and
                    ' any code other than "00" ends in Fine. There is no "10" special case for
                    ' either.
                    If ivaStringetta <> "00" Then
                        GoTo Fine
                    End If
                End If
            Next

            ' Departments are sent after all categories have been accepted.
            Label242.Text = "Invio Reparti in corso..."
            My.Application.DoEvents()
            ' Each department string already holds all its fields with ";" turned into "/", so
            ' it is appended as it is. Empty entries send nothing.
            For x = 0 To 59
                K2 = 10
                TestoReparto = partite(x)
                If TestoReparto.Length > 0 Then
                    ' For x = 2 and partite(2) = "Bar/1/22/", the command is "N/3/Bar/1/22/". The
                    ' department number is x + 1, matching the REPARTO key the value came from.
                    Comando = "N/" + (x + 1).ToString.Trim + "/" + TestoReparto
NextErr:                Dim ritErr2 As Boolean = False
                    If CommType = 1 Then
                        ritErr2 = InviaUnoRS232(Comando)
                    ElseIf CommType = 2 Then
                        ritErr2 = InviaUnoUDP(Comando)
                    ElseIf CommType = 3 Then
                        ritErr2 = InviaUnoTCP(Comando)
                    ElseIf CommType = 4 Then
                        ritErr2 = InviaUnoTCP_DCR(Comando)
                    End If
                    If ritErr2 = False Then
                        GoTo FineErrore
                    End If
                    ivaStringetta = RitornaCom.Substring(0, 2)
                    If ivaStringetta = "1A" Then
                        If K2 = 0 Then
                            GoTo Fine
                        Else
                            K2 = K2 - 1
                            Thread.Sleep(50)
                            GoTo NextErr
                        End If
                    End If
                    If ivaStringetta <> "00" Then
                        GoTo Fine
                    End If
                End If
            Next

            ' Payments follow the departments. For them, a "10" reply has its own message, as it
            ' does for headers and rates.
            Label242.Text = "Invio Pagamenti in corso..."
            My.Application.DoEvents()
            Dim valoreSimbolo As String = ""
            ' All 20 payments are always sent, blank ones included, unlike categories and
            ' departments.
            For x = 0 To 19
                K2 = 10
                ' Padding and then cutting makes the code exactly 4 characters. For example,
                ' "CA" becomes "CA  " and "CARTA" becomes "CART".
                pagamenti(x) = pagamenti(x).PadRight(4, " "c)
                If denominazioni(x) <> "" Then
                    denominazioni(x) = Replace(denominazioni(x), "/", cTilde)
                End If
                ' pagamenti(x) is never empty here, having just been padded to at least 4
                ' characters, so this Replace always runs.
                If pagamenti(x) <> "" Then
                    pagamenti(x) = Replace(pagamenti(x), "/", cTilde)
                End If
                ' valoreSimbolo is only the length measure for the name cut just below.
                valoreSimbolo = denominazioni(x)
                ' Names are limited to 25 characters on models whose name contains HYDRA, RT30
                ' or DCR, and to 15 on all others. The cut happens after "/" has been
                ' replaced, so the limit counts the escaped text.
                If Modello.ToUpper().Contains("HYDRA") = True Or Modello.ToUpper().Contains("RT30") = True Or Modello.ToUpper().Contains("DCR") = True Then
                    ' On HYDRA, RT30 or DCR models, a 30-character escaped name is cut to its
                    ' first 25 characters.
                    If valoreSimbolo.Length > 25 Then
                        denominazioni(x) = denominazioni(x).Substring(0, 25)
                    End If
                Else
                    If valoreSimbolo.Length > 15 Then
                        denominazioni(x) = denominazioni(x).Substring(0, 15)
                    End If
                End If
                ' A nature of exactly "5" is sent as an empty field. Any other value, including an
                ' empty one, is sent unchanged.
                If naturaIVA(x) = "5" Then
                    naturaIVA(x) = "" ' Disabilita NON RISCOSSI
                End If
                If pagamenti(x).Length > 4 Then
                    pagamenti(x) = pagamenti(x).Substring(0, 4)
                End If
                ' The third field is always sent as "1.00". The third value in the file is
                ' skipped during parsing.
                Comando = "E/" + (x + 1).ToString.Trim + "/" + denominazioni(x) + "/" + pagamenti(x) + "/1.00/" + percentPagamneto(x) + "/" + bitmap(x) + "/" + descPagamento(x) + "/" + naturaIVA(x) + "/"
frP2:               Dim rit4P As Boolean = False
                If CommType = 1 Then
                    rit4P = InviaUnoRS232(Comando)
                ElseIf CommType = 2 Then
                    rit4P = InviaUnoUDP(Comando)
                ElseIf CommType = 3 Then
                    rit4P = InviaUnoTCP(Comando)
                ElseIf CommType = 4 Then
                    rit4P = InviaUnoTCP_DCR(Comando)
                End If
                If rit4P = False Then
                    GoTo FineErrore
                End If
                ivaStringetta = RitornaCom.Substring(0, 2)
                If ivaStringetta = "1A" Then
                    If K2 = 0 Then
                        GoTo Fine
                    Else
                        K2 = K2 - 1
                        Thread.Sleep(50)
                        GoTo frP2
                    End If
                ElseIf ivaStringetta = "10" Then
                    Me.Cursor = Cursors.Default
                    Panel28.Visible = False
                    Label242.Text = ""
                    If BloccaAudio = False Then
                        My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    End If
                    MsgBox("ATTENZIONE!! Invio info Pagamenti alla stampante non riuscito! E' necessario prima effettuare la chiusura fiscale (azzeramento). L'invio della configurazione è annullato.", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then
                        My.Computer.Audio.Stop()
                    End If
                    LockKey = False
                    TastoSeloTec = 0
                    SettaColoreTastiTec()
                    AbilitaTastiDisplay()
                    Timer2.Interval = 200
                    Timer2.Enabled = True
                    Exit Sub
                ElseIf ivaStringetta <> "00" Then
                    GoTo Fine
                End If
            Next
            Label242.Text = "Invio Messaggi in corso..."
            My.Application.DoEvents()

            Dim MessaggioStringa, MessaggioStato As String
            MessaggioStringa = ""
            ' MessaggioStato starts at "0" and becomes "1" only when one of the ten messages is
            ' picked below.
            MessaggioStato = "0"
            ' Only the enabled message with the lowest number is sent. Any other enabled
            ' messages are ignored.
            If MsgStato(0) = "1" Then
                ' The If chain stops at the first enabled message, so for example enabled messages
                ' 3 and 7 send only message 3.
                MessaggioStringa = MsgCont(0)
                MessaggioStato = "1"
            ElseIf MsgStato(1) = "1" Then
                MessaggioStringa = MsgCont(1)
                MessaggioStato = "1"
            ElseIf MsgStato(2) = "1" Then
                MessaggioStringa = MsgCont(2)
                MessaggioStato = "1"
            ElseIf MsgStato(3) = "1" Then
                MessaggioStringa = MsgCont(3)
                MessaggioStato = "1"
            ElseIf MsgStato(4) = "1" Then
                MessaggioStringa = MsgCont(4)
                MessaggioStato = "1"
            ElseIf MsgStato(5) = "1" Then
                MessaggioStringa = MsgCont(5)
                MessaggioStato = "1"
            ElseIf MsgStato(6) = "1" Then
                MessaggioStringa = MsgCont(6)
                MessaggioStato = "1"
            ElseIf MsgStato(7) = "1" Then
                MessaggioStringa = MsgCont(7)
                MessaggioStato = "1"
            ElseIf MsgStato(8) = "1" Then
                MessaggioStringa = MsgCont(8)
                MessaggioStato = "1"
            ElseIf MsgStato(9) = "1" Then
                MessaggioStringa = MsgCont(9)
                MessaggioStato = "1"
            End If
            K2 = 10
            ' When no message is enabled, or its text is empty, no message command is sent and
            ' the flow continues at PSParam.
            If MessaggioStato = "1" And MessaggioStringa.Length > 0 Then
                ' Only the message text is escaped. Setting and the scroll time go into the
                ' command as they were parsed.
                MessaggioStringa = Replace(MessaggioStringa, "/", cTilde)
                ' For message "Benvenuti", Setting "0" and tempo_scroll "10", the command is
                ' "</1/0/Benvenuti/10/".
                Comando = "</1/" + Setting + "/" + MessaggioStringa + "/" + tempo_scroll.ToString.Trim + "/"
frMESS:             Dim ritMESS As Boolean = False
                If CommType = 1 Then
                    ritMESS = InviaUnoRS232(Comando)
                ElseIf CommType = 2 Then
                    ritMESS = InviaUnoUDP(Comando)
                ElseIf CommType = 3 Then
                    ritMESS = InviaUnoTCP(Comando)
                ElseIf CommType = 4 Then
                    ritMESS = InviaUnoTCP_DCR(Comando)
                End If
                If ritMESS = False Then
                    GoTo FineErrore
                End If
                ivaStringetta = RitornaCom.Substring(0, 2)
                If ivaStringetta = "00" Then
                    GoTo PSParam
                ElseIf ivaStringetta = "1A" Then
                    If K2 = 0 Then
                        GoTo Fine
                    Else
                        K2 = K2 - 1
                        Thread.Sleep(50)
                        GoTo frMESS
                    End If
                End If
                ' Any other reply to the message command ends in Fine, so the parameters are not
                ' sent.
                GoTo Fine
            End If
' PSParam is reached after a "00" reply to the message command, or directly when no message is
' sent.
PSParam:        Label242.Text = "Invio Parametri S in corso..."
            My.Application.DoEvents()
            ' The old firmware "S" command carries every flag, limit and parameter field. The
            ' new firmware "&" command carries only statoFlag, the first four S limits, the
            ' first two ECR values and riporto. The remaining positions are sent empty.
            If ModelloNewFW = False Then
                ' The S command lists, in order: statoFlag, the seven S limits, ECR values 0 and
                ' 1, the nine WLC fields, the nine PLC fields, riporto, and ECR value 2 last.
                Comando = "S/" + statoFlag + "/" + paramS(0) + "/" + paramS(1) + "/" + paramS(2) + "/" + paramS(3) + "/" + paramS(4) + "/" + paramS(5) + "/" + paramS(6) + "/" + paramECR(0) + "/" + paramECR(1) + "/" + paramWLC(0) + "/" + paramWLC(1) + "/" + paramWLC(2) + "/" + paramWLC(3) + "/" + paramWLC(4) + "/" + paramWLC(5) + "/" + paramWLC(6) + "/" + paramWLC(7) + "/" + paramWLC(8) + "/" + paramPLC(0) + "/" + paramPLC(1) + "/" + paramPLC(2) + "/" + paramPLC(3) + "/" + paramPLC(4) + "/" + paramPLC(5) + "/" + paramPLC(6) + "/" + paramPLC(7) + "/" + paramPLC(8) + "/" + riporto + "/" + paramECR(2) + "/"
            Else
                ' In the & command, statoFlag is followed by one empty field and then the four S
                ' limits. The runs of empty fields keep the ECR values and riporto at fixed
                ' positions, so the literal "/" counts must stay as they are.
                Comando = "&/" + statoFlag + "//" + paramS(0) + "/" + paramS(1) + "/" + paramS(2) + "/" + paramS(3) + "/" + paramECR(0) + "/" + paramECR(1) + "///////////////////" + riporto + "/////////"
            End If
            K2 = 10
frag2Par:       Dim rit2P As Boolean = False
            If CommType = 1 Then
                rit2P = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit2P = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit2P = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit2P = InviaUnoTCP_DCR(Comando)
            End If
            If rit2P = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "00" Then
                GoTo PSParOK
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frag2Par
                End If
            End If
            ' Any reply other than "00" ends in Fine, so the optional files, logos and Ethernet
            ' settings are not sent.
            GoTo Fine
PSParOK:
            ' The keyboard file is optional. An unticked CheckBox14 or a missing file silently
            ' moves on to the sales parameters.
            If CheckBox14.Checked = False Then
                GoTo ParVen
            End If
            Label242.Text = "Lettura File Configurazione Tastiera e invio configurazione..."
            My.Application.DoEvents()
            ' FilePathConfigurazioneCompleto is reused for each optional file, since the main
            ' file's path is no longer needed.
            FilePathConfigurazioneCompleto = Path.Combine(FilePathConfigurazioni, "Configurazione_Tastiera.TXT")
            If System.IO.File.Exists(FilePathConfigurazioneCompleto) = False Then
                GoTo ParVen
            End If
            ' The flag and ConfigurazioneStr are reused here, since every value from the main
            ' file has already been parsed.
            ErroreConfigurazione = False
            ' The read follows the same pattern as for the main file. ReadToEnd runs at most once,
            ' and any exception sets the flag.
            Try
                Using objReader2 As New System.IO.StreamReader(FilePathConfigurazioneCompleto)
                    Do While objReader2.EndOfStream = False
                        ConfigurazioneStr = objReader2.ReadToEnd()
                    Loop
                    objReader2.Close()
                End Using
            Catch ex As Exception
                ErroreConfigurazione = True
            End Try
            ' An unreadable keyboard file is deleted, and the upload stops here. Sales
            ' parameters, logos and Ethernet are not sent, although the earlier sections
            ' already were.
            If ErroreConfigurazione Then
                Try
                    System.IO.File.Delete(FilePathConfigurazioneCompleto)
                Catch ex1 As Exception

                End Try
                Me.Cursor = Cursors.Default
                Panel28.Visible = False
                Label242.Text = ""
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! File di configurazione tastiera corrotto! La richiesta di salvataggio configurazione su stampante è abbandonata.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                LockKey = False
                TastoSeloTec = 0
                SettaColoreTastiTec()
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            End If
            ' The loop always leaves through Exit Do. f2 itself is set False only when the
            ' remaining text is empty.
            Dim f2 As Boolean = True
            Dim TxtPos As Integer = 0
            Dim comandoTastiera As String = ""
            Do While f2 = True
                K2 = 10
                ' Each keyboard command is the text from "G/" to the end of its line, trimmed.
                ' A final line without CRLF is dropped and ends the loop. K2 is reset for
                ' every command, so each one gets its own 10 retries.
                If ConfigurazioneStr.Length = 0 Then
                    f2 = False
                    Exit Do
                Else
                    ' For "G/1/2/3" CRLF "G/4/5" CRLF, the first pass sends "G/1/2/3" and keeps
                    ' "2/3" CRLF "G/4/5" CRLF. The next search there finds "G/4/5". A file with no
                    ' "G/" at all sends nothing and moves on to the sales parameters.
                    TxtPos = ConfigurazioneStr.IndexOf("G/")
                    If TxtPos = -1 Then
                        ConfigurazioneStr = ""
                        Exit Do
                    End If
                    comandoTastiera = ConfigurazioneStr.Substring(TxtPos)
                    ' The remainder is cut 5 characters past the start of "G/", not at the end
                    ' of the line. The next search therefore begins inside the current
                    ' command, and a "G/" appearing later on the same line would be sent as a
                    ' separate command.
                    ConfigurazioneStr = ConfigurazioneStr.Substring(TxtPos + 5)
                    TxtPos = comandoTastiera.IndexOf(vbCrLf)
                    ' A "G/" with no CRLF after it ends the loop without sending that command.
                    If TxtPos = -1 Then
                        ConfigurazioneStr = ""
                        Exit Do
                    End If
                    ' The command is trimmed, so spaces before the line break are not sent.
                    comandoTastiera = comandoTastiera.Substring(0, TxtPos).Trim
frX3:                   Dim rit3X As Boolean = False
                    If CommType = 1 Then
                        rit3X = InviaUnoRS232(comandoTastiera)
                    ElseIf CommType = 2 Then
                        rit3X = InviaUnoUDP(comandoTastiera)
                    ElseIf CommType = 3 Then
                        rit3X = InviaUnoTCP(comandoTastiera)
                    ElseIf CommType = 4 Then
                        rit3X = InviaUnoTCP_DCR(comandoTastiera)
                    End If
                    If rit3X = False Then
                        GoTo FineErrore
                    End If
                    ivaStringetta = RitornaCom.Substring(0, 2)
                    ' The retry jumps to frX3 inside the same pass of the Do loop, so the same
                    ' keyboard command is resent. ConfigurazioneStr has already been cut and is
                    ' not touched by the retry.
                    If ivaStringetta = "1A" Then
                        If K2 = 0 Then
                            GoTo Fine
                        Else
                            K2 = K2 - 1
                            Thread.Sleep(50)
                            GoTo frX3
                        End If
                    End If
                    ' Besides "00", the keyboard commands also accept "46" and "2A" as
                    ' success. The text of the failing command is added to the status label,
                    ' and because Fine prints Label242.Text, the error message shows which
                    ' keyboard command was refused.
                    If ivaStringetta <> "00" And ivaStringetta <> "46" And ivaStringetta <> "2A" Then
                        Label242.Text += " Comando: " + comandoTastiera
                        GoTo Fine
                    End If
                End If
            Loop


' ParVen is reached after the keyboard commands, or directly when CheckBox14 is unticked or the
' keyboard file is missing.
ParVen:
            ' CheckBox15 controls the sales parameters just as CheckBox14 controls the keyboard
            ' file. When it is unticked, the upload moves straight on to the logos.
            If CheckBox15.Checked = False Then
                GoTo ScriviLogo
            End If
            Label242.Text = "Lettura File Parametri Vendita e invio configurazione..."
            My.Application.DoEvents()
            FilePathConfigurazioneCompleto = Path.Combine(FilePathConfigurazioni, "Configurazione_Vendita.TXT")
            ' A missing sales file is not an error. The upload moves on to the logos without
            ' sending either sales command.
            If System.IO.File.Exists(FilePathConfigurazioneCompleto) = False Then
                GoTo ScriviLogo
            End If
            ErroreConfigurazione = False
            Try
                Using objReader4 As New System.IO.StreamReader(FilePathConfigurazioneCompleto)
                    Do While objReader4.EndOfStream = False
                        ConfigurazioneStr = objReader4.ReadToEnd()
                    Loop
                    objReader4.Close()
                End Using
            Catch ex As Exception
                ErroreConfigurazione = True
            End Try
            ' An unreadable sales file is deleted, and logos and Ethernet are not sent.
            If ErroreConfigurazione Then
                Try
                    System.IO.File.Delete(FilePathConfigurazioneCompleto)
                Catch ex1 As Exception

                End Try
                Me.Cursor = Cursors.Default
                Panel28.Visible = False
                Label242.Text = ""
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! File di configurazione parametri Vendita corrotto! La richiesta di salvataggio configurazione su stampante è abbandonata.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                LockKey = False
                TastoSeloTec = 0
                SettaColoreTastiTec()
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            End If
            ' Every sales option defaults to "0". Keys are matched case-insensitively anywhere
            ' in the file, and each value is whatever follows the first "=" on that line.
            Dim sv, Rv, CalcolaVoce, XmlInZ, VenIVA, CoupRegal, AppenPag As String
            sv = "0"
            Rv = "0"
            XmlInZ = "0"
            AppenPag = "0"
            CalcolaVoce = "0"
            CoupRegal = "0"
            VenIVA = "0"
            Dim TP As Integer = 0
            ' An empty file leaves every option at "0", and both commands are still sent.
            If ConfigurazioneStr.Length > 0 Then
                ' The key is searched in an uppercased copy, and the position is then used on the
                ' original text, which relies on ToUpper keeping the length unchanged. Key
                ' matching ignores case, and the first occurrence in the file wins.
                TP = ConfigurazioneStr.ToUpper.IndexOf("VENDITA A ZERO")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            ' For the line "Vendita a zero = 1" the value is "1". The "=" is
                            ' searched only within the line, so a line without "=", or a key on a
                            ' last line without CRLF, leaves the default.
                            Rv = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If

                TP = ConfigurazioneStr.ToUpper.IndexOf("TIPO STORNO")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            ' TIPO STORNO sets sv, which follows Rv in the sub-code 15 command.
                            sv = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If

                TP = ConfigurazioneStr.ToUpper.IndexOf("SC-MAGG IN Z")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            ' CalcolaVoce, CoupRegal, VenIVA, XmlInZ and AppenPag are read in this
                            ' block, and they go into the sub-code 16 command in that order.
                            CalcolaVoce = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If

                TP = ConfigurazioneStr.ToUpper.IndexOf("COUPON SCONTRINO REGALO")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            CoupRegal = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If

                TP = ConfigurazioneStr.ToUpper.IndexOf("VENTILAZIONE IVA")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            VenIVA = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If

                TP = ConfigurazioneStr.ToUpper.IndexOf("XML IN Z")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            XmlInZ = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If

                TP = ConfigurazioneStr.ToUpper.IndexOf("APPENDICE PAGAMENTI DOCUMENTO")
                If TP > -1 Then
                    cc = ConfigurazioneStr.Substring(TP)
                    TP = cc.IndexOf(vbCrLf)
                    If TP > -1 Then
                        cc = cc.Substring(0, TP).Trim
                        TP = cc.IndexOf("=")
                        If TP > -1 Then
                            AppenPag = cc.Substring(TP + 1).Trim
                        End If
                    End If
                End If
            End If
            ' A value must be exactly one character long, otherwise it is sent as "0". For
            ' example, "1" is kept, while "10" and "" both become "0".
            If Rv.Length <> 1 Then
                Rv = "0"
            End If
            If sv.Length <> 1 Then
                sv = "0"
            End If
            ' FinitoPV records whether the one allowed resend after a "05" reply has already been
            ' used.
            Dim FinitoPV As Boolean
            FinitoPV = False
            K2 = 10
            ' On a "05" reply the command is resent once with one fewer trailing "/". A second
            ' "05" ends the upload through Fine. The same applies to the second command below.
            Comando = "\/15////////////" + Rv + sv + "0000000//"
Inl3:           Dim rit5P As Boolean = False
            If CommType = 1 Then
                rit5P = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit5P = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit5P = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit5P = InviaUnoTCP_DCR(Comando)
            End If
            If rit5P = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "05" Then
                If FinitoPV = False Then
                    FinitoPV = True
                    K2 = 10
                    ' The resend differs only in ending with one "/" instead of two. K2 is reset,
                    ' so the resend also gets the full busy retries.
                    Comando = "\/15////////////" + Rv + sv + "0000000/"
                    GoTo Inl3
                Else
                    GoTo Fine
                End If
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo Inl3
                End If
            ElseIf ivaStringetta <> "00" Then
                GoTo Fine
            End If
            'FINE PRIMO COMANDO
            If CalcolaVoce.Length <> 1 Then
                CalcolaVoce = "0"
            End If
            If CoupRegal.Length <> 1 Then
                CoupRegal = "0"
            End If
            If VenIVA.Length <> 1 Then
                VenIVA = "0"
            End If
            If XmlInZ.Length <> 1 Then
                XmlInZ = "0"
            End If
            If AppenPag.Length <> 1 Then
                AppenPag = "0"
            End If
            ' FinitoPV is reset so this command gets its own single resend.
            K2 = 10
            ' With CalcolaVoce "1" and the other four "0", the command is
            ' "\/16////////////100000000//": the five flags followed by "0000//".
            Comando = "\/16////////////" + CalcolaVoce + CoupRegal + VenIVA + XmlInZ + AppenPag + "0000//"
            FinitoPV = False
Inl4:           Dim rit6P As Boolean = False
            If CommType = 1 Then
                rit6P = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit6P = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit6P = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit6P = InviaUnoTCP_DCR(Comando)
            End If
            If rit6P = False Then
                GoTo FineErrore
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            If ivaStringetta = "05" Then
                If FinitoPV = False Then
                    FinitoPV = True
                    K2 = 10
                    Comando = "\/16////////////" + CalcolaVoce + CoupRegal + VenIVA + XmlInZ + AppenPag + "0000/"
                    GoTo Inl4
                Else
                    GoTo Fine
                End If
            ElseIf ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo Inl4
                End If
            ElseIf ivaStringetta <> "00" Then
                GoTo Fine
            End If

' ScriviLogo is reached after the sales parameters, or directly when CheckBox15 is unticked or the
' sales file is missing.
ScriviLogo:
            ' BMP01ONOFF is shared by both logo paths, with one slot for each of the files
            ' BMP01 to BMP09.
            Dim BMP01ONOFF(8) As Integer
            ' attUP turns True as soon as any one logo file exists, and it decides whether there
            ' is anything to send.
            Dim attUP As Boolean = False
            ' Logos go by FTP when it is available, and row by row through "$" commands
            ' otherwise (InviaBarLin). In both paths CheckBox13 must be ticked and at least
            ' one BMP01 to BMP09 file must exist.
            If FTPpresente = False Then
                ' FTPpresente is only read here, and it selects between the two logo paths.
                GoTo InviaBarLin
            End If
            ' Serial connections and HELIOS models skip the FTP path and also skip the
            ' row-by-row path, going straight to the Ethernet step.
            If CommType = 1 Or Modello.ToUpper.Contains("HELIOS") Then
                GoTo ScriviWEB
            End If
            ' CheckBox13 controls the logos on both paths: here for FTP, and at InviaBarLin for
            ' the row-by-row commands.
            If CheckBox13.Checked = False Then
                GoTo ScriviWEB
            End If
            Label242.Text = "Verifica presenza Loghi BMP in cartella di configurazione..."
            My.Application.DoEvents()
            For x = 0 To 8
                BMP01ONOFF(x) = 0
            Next
            ' Each of the nine checks sets one BMP01ONOFF slot, slot 0 for BMP01.BMP through slot
            ' 8 for BMP09.BMP. The send loop later rebuilds each file name from the same index.
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP01.BMP") = True Then
                BMP01ONOFF(0) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP02.BMP") = True Then
                BMP01ONOFF(1) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP03.BMP") = True Then
                BMP01ONOFF(2) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP04.BMP") = True Then
                BMP01ONOFF(3) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP05.BMP") = True Then
                BMP01ONOFF(4) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP06.BMP") = True Then
                BMP01ONOFF(5) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP07.BMP") = True Then
                BMP01ONOFF(6) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP08.BMP") = True Then
                BMP01ONOFF(7) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP09.BMP") = True Then
                BMP01ONOFF(8) = 1
                attUP = True
            End If
            ' With no logo file present, nothing is requested from the device and FTP access is
            ' left unchanged.
            If attUP = False Then
                GoTo ScriviWEB
            End If
            Label242.Text = "Invio Loghi BMP in corso..."
            Dim ftpUtente As String = ""
            Dim ftpPassword As String = ""
            Dim tempFTPPathFileACC(3) As String
            Dim ftpACC As Boolean = False
            ' The FTP host is IPprint, not the address read from the ETHERNET line, which is sent
            ' only at the very end.
            Dim hostIP As String = IPprint
            Dim nomefile As String = ""
            Dim stringatxt As String = ""
            ' The FTP script lives in Richiedi_BMP.txt under AppPath. It is overwritten for each
            ' FTP run and deleted after each run.
            Dim ftppath As String = AppPath + "\Richiedi_BMP.txt"
            K2 = 10
' The ",/2/" request only goes out over UDP or TCP. CommType 1 never gets here, because the serial
' case jumps to ScriviWEB above.
frBMP11:        Dim ritBMP11 As Boolean = False
            If CommType = 2 Then
                ritBMP11 = InviaUnoUDP(",/2/")
            ElseIf CommType = 3 Then
                ritBMP11 = InviaUnoTCP(",/2/")
            ElseIf CommType = 4 Then
                ritBMP11 = InviaUnoTCP_DCR(",/2/")
            End If
            If ritBMP11 = False Then
                GoTo FineErrore
            End If
            cc = RitornaCom
            ivaStringetta = cc.Substring(0, 2)
            If ivaStringetta = "1A" Then
                If K2 = 0 Then
                    GoTo Fine
                Else
                    K2 = K2 - 1
                    Thread.Sleep(50)
                    GoTo frBMP11
                End If
            ElseIf ivaStringetta <> "00" Then
                GoTo Fine
            End If
            ' The reply fields start at character 9 and are split on "/". Field 0 equal to "1"
            ' means FTP access is already on, and fields 1 and 2 are the user and password.
            ' The reply must carry at least three fields.
            cc = cc.Substring(9)
            ' Split on "/" gives the reply fields. tempFTPPathFileACC is replaced by the array
            ' Split returns, so its declared size does not matter.
            tempFTPPathFileACC = cc.Split("/"c)
            ftpACC = False
            ' For reply fields that read "0/user/pass/...", ftpACC is False. The user and password
            ' are then reused in both FTP scripts and in the switch-on and switch-off commands.
            If tempFTPPathFileACC(0).Trim = "1" Then
                ftpACC = True
            End If
            ftpUtente = tempFTPPathFileACC(1).Trim
            ftpPassword = tempFTPPathFileACC(2).Trim
            Dim ftpMSG2 As Boolean = False
            Dim ComandoFTP As String = ""
            ' When FTP access is off, it is switched on here and switched off again after the
            ' uploads. A "05" or "02" reply triggers one resend of the same command with one
            ' fewer trailing "/". A second such reply ends the upload through Fine.
            If ftpACC = False Then
                K2 = 10
                ' The switch-on command repeats the user and password read from the device. The
                ' switch-off command at the end has the same layout with "000000000/" in place of
                ' "100000000//".
                ComandoFTP = "\/2////" + ftpUtente + "/" + ftpPassword + "///////100000000//"
fr333:              Dim rit333 As Boolean = False
                If CommType = 2 Then
                    rit333 = InviaUnoUDP(ComandoFTP)
                ElseIf CommType = 3 Then
                    rit333 = InviaUnoTCP(ComandoFTP)
                ElseIf CommType = 4 Then
                    rit333 = InviaUnoTCP_DCR(ComandoFTP)
                End If
                If rit333 = False Then
                    GoTo FineErrore
                End If
                cc = RitornaCom
                ivaStringetta = cc.Substring(0, 2)
                ' Both "05" and "02" lead to the single resend, which is tracked by ftpMSG2.
                If ivaStringetta = "05" Or ivaStringetta = "02" Then
                    If ftpMSG2 = False Then
                        ftpMSG2 = True
                        ComandoFTP = "\/2////" + ftpUtente + "/" + ftpPassword + "///////100000000/"
                        K2 = 10
                        GoTo fr333
                    Else
                        GoTo Fine
                    End If
                ElseIf ivaStringetta = "1A" Then
                    If K2 = 0 Then
                        GoTo Fine
                    Else
                        K2 = K2 - 1
                        Thread.Sleep(50)
                        GoTo fr333
                    End If
                ElseIf ivaStringetta <> "00" Then
                    GoTo Fine
                End If
            End If
            ' Logos are uploaded in order from BMP01 to BMP09, and only those whose file exists in
            ' the folder.
            For x = 0 To 8
                If BMP01ONOFF(x) = 1 Then
                    ' The file name is built from the loop index as "BMP0" + (x + 1), so x from 0
                    ' to 8 gives BMP01.BMP to BMP09.BMP, and the same name is used on the device.
                    nomefile = "BMP0" + (x + 1).ToString.Trim + ".BMP"
                    ' Each logo is first deleted on the device and then uploaded, using two
                    ' separate FTP runs that share the same script file. A failure in the
                    ' delete run stops everything through FineErrore.
                    stringatxt = "open " + hostIP + vbCrLf
                    ' After the open line, the console FTP client reads the user name and password
                    ' as the answers to its login prompts, then runs the command and quits.
                    stringatxt = stringatxt + ftpUtente + vbCrLf
                    stringatxt = stringatxt + ftpPassword + vbCrLf
                    stringatxt = stringatxt + "delete " + nomefile + vbCrLf
                    stringatxt = stringatxt + "quit"
                    Try
                        ' StreamWriter given only a path overwrites any earlier script, and
                        ' WriteLine ends the file with a line break after "quit".
                        Using sw3333 As StreamWriter = New StreamWriter(ftppath)
                            sw3333.WriteLine(stringatxt)
                            sw3333.Close()
                        End Using
                    Catch Err333 As Exception
                    End Try

                    Dim procReturn3333 As System.Diagnostics.Process
                    Dim prcspar3333 As New ProcessStartInfo
                    ' FTP.EXE is started by name, so Windows finds it through its usual executable
                    ' search, which includes the system folder.
                    prcspar3333.FileName = "FTP.EXE"
                    ' The script and Temp.bmp are named here by relative paths, but they are
                    ' written and copied under AppPath. FTP.EXE resolves relative names
                    ' against the current directory, which this process passes on because
                    ' WorkingDirectory is not set. The upload therefore finds its files only
                    ' when the current directory is AppPath.
                    prcspar3333.Arguments = " -s:" + "Richiedi_BMP.txt"
                    ' UseShellExecute must be False for the output and error redirection below to
                    ' work.
                    prcspar3333.UseShellExecute = False
                    prcspar3333.RedirectStandardError = True
                    prcspar3333.RedirectStandardOutput = True
                    prcspar3333.CreateNoWindow = True
                    prcspar3333.WindowStyle = ProcessWindowStyle.Hidden
                    procReturn3333 = Process.Start(prcspar3333)
                    ' Any text at all on FTP's standard error counts as a failed transfer.
                    ' Standard error is read to the end before WaitForExit.
                    Dim objString3333 As String = procReturn3333.StandardError.ReadToEnd
                    procReturn3333.WaitForExit()
                    ' Even a delete run that only reports a problem on standard error counts as a
                    ' failure, and it stops the whole upload through FineErrore.
                    If objString3333.Length > 0 Then
                        procReturn3333.Close()
                        procReturn3333.Dispose()
                        If BloccaAudio = False Then
                            My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
                        End If
                        MsgBox("Attenzione!! Errore nell'invio dei Loghi BMP alla stampante.", MsgBoxStyle.Critical, "Errore")
                        If BloccaAudio = False Then
                            My.Computer.Audio.Stop()
                        End If
                        Try
                            If System.IO.File.Exists(ftppath) = True Then
                                System.IO.File.Delete(ftppath)
                            End If
                        Catch ex As Exception

                        End Try
                        GoTo FineErrore
                    Else
                        procReturn3333.Close()
                        procReturn3333.Dispose()
                        Try
                            If System.IO.File.Exists(ftppath) = True Then
                                System.IO.File.Delete(ftppath)
                            End If
                        Catch ex As Exception

                        End Try
                        Try
                            ' File.Copy without overwrite fails when Temp.bmp already exists,
                            ' and that exception is swallowed here. Deleting Temp.bmp after
                            ' every upload keeps the next copy able to create it.
                            System.IO.File.Copy(FilePathConfigurazioni + "\" + nomefile, AppPath + "\" + "Temp.bmp")
                        Catch Err44S As Exception
                        End Try
                        ' The upload script sends the local Temp.bmp under the logo's own name, so
                        ' the device receives BMP01.BMP to BMP09.BMP regardless of the temporary
                        ' name.
                        stringatxt = "open " + hostIP + vbCrLf
                        stringatxt = stringatxt + ftpUtente + vbCrLf
                        stringatxt = stringatxt + ftpPassword + vbCrLf
                        stringatxt = stringatxt + "put Temp.bmp " + nomefile + vbCrLf
                        stringatxt = stringatxt + "quit"
                        Try
                            Using sw3333 As StreamWriter = New StreamWriter(ftppath)
                                sw3333.WriteLine(stringatxt)
                                sw3333.Close()
                            End Using
                        Catch Err333 As Exception
                        End Try

                        Dim procReturn3334 As System.Diagnostics.Process
                        Dim prcspar3334 As New ProcessStartInfo
                        prcspar3334.FileName = "FTP.EXE"
                        prcspar3334.Arguments = " -s:" + "Richiedi_BMP.txt"
                        prcspar3334.UseShellExecute = False
                        prcspar3334.RedirectStandardError = True
                        prcspar3334.RedirectStandardOutput = True
                        prcspar3334.CreateNoWindow = True
                        prcspar3334.WindowStyle = ProcessWindowStyle.Hidden
                        procReturn3334 = Process.Start(prcspar3334)
                        ' The upload run is judged the same way: any text on standard error counts
                        ' as a failure.
                        Dim objString3334 As String = procReturn3334.StandardError.ReadToEnd
                        procReturn3334.WaitForExit()
                        If objString3334.Length > 0 Then
                            procReturn3334.Close()
                            procReturn3334.Dispose()
                            If BloccaAudio = False Then
                                My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
                            End If
                            MsgBox("Attenzione!! Errore nell'invio dei Loghi BMP alla stampante.", MsgBoxStyle.Critical, "Errore")
                            If BloccaAudio = False Then
                                My.Computer.Audio.Stop()
                            End If
                            Try
                                If System.IO.File.Exists(ftppath) = True Then
                                    System.IO.File.Delete(ftppath)
                                End If
                                If System.IO.File.Exists(AppPath + "\" + "Temp.bmp") = True Then
                                    System.IO.File.Delete(AppPath + "\" + "Temp.bmp")
                                End If
                            Catch Err45 As Exception

                            End Try
                            GoTo FineErrore
                        Else
                            procReturn3334.Close()
                            procReturn3334.Dispose()
                        End If
                        ' After a successful upload, both the script and Temp.bmp are removed, so
                        ' the next logo starts with neither file present.
                        Try
                            If System.IO.File.Exists(ftppath) = True Then
                                System.IO.File.Delete(ftppath)
                            End If
                            If System.IO.File.Exists(AppPath + "\" + "Temp.bmp") = True Then
                                System.IO.File.Delete(AppPath + "\" + "Temp.bmp")
                            End If
                        Catch Err46 As Exception

                        End Try
                    End If
                End If
            Next
            ' Reset so the switch-off command gets its own single resend on a "05" or "02"
            ' reply.
            ftpMSG2 = False
            ' Access is switched off again only when it was off before the uploads, which leaves a
            ' device that already had FTP on as it was.
            If ftpACC = False Then
                K2 = 10
                ComandoFTP = "\/2////" + ftpUtente + "/" + ftpPassword + "///////000000000/"
fr345:              Dim rit345 As Boolean = False
                If CommType = 2 Then
                    rit345 = InviaUnoUDP(ComandoFTP)
                ElseIf CommType = 3 Then
                    rit345 = InviaUnoTCP(ComandoFTP)
                ElseIf CommType = 4 Then
                    rit345 = InviaUnoTCP_DCR(ComandoFTP)
                End If
                If rit345 = False Then
                    GoTo FineErrore
                End If
                cc = RitornaCom
                ivaStringetta = cc.Substring(0, 2)
                If ivaStringetta = "05" Or ivaStringetta = "02" Then
                    If ftpMSG2 = False Then
                        ftpMSG2 = True
                        ComandoFTP = "\/2////" + ftpUtente + "/" + ftpPassword + "///////000000000/"
                        K2 = 10
                        GoTo fr345
                    Else
                        GoTo Fine
                    End If
                ElseIf ivaStringetta = "1A" Then
                    If K2 = 0 Then
                        GoTo Fine
                    Else
                        K2 = K2 - 1
                        Thread.Sleep(50)
                        GoTo fr345
                    End If
                ElseIf ivaStringetta <> "00" Then
                    GoTo Fine
                End If
            End If
            ' After the FTP path, the upload skips the row-by-row path and goes to the Ethernet
            ' step.
            GoTo ScriviWEB
' InviaBarLin runs when FTPpresente is False. Unlike the FTP path, it also runs over a serial
' connection and on HELIOS models.
InviaBarLin:
            If CheckBox13.Checked = False Then
                GoTo ScriviWEB
            End If
            Label242.Text = "Verifica presenza Loghi BMP in cartella di configurazione..."
            My.Application.DoEvents()
            For x = 0 To 8
                BMP01ONOFF(x) = 0
            Next
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP01.BMP") = True Then
                BMP01ONOFF(0) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP02.BMP") = True Then
                BMP01ONOFF(1) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP03.BMP") = True Then
                BMP01ONOFF(2) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP04.BMP") = True Then
                BMP01ONOFF(3) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP05.BMP") = True Then
                BMP01ONOFF(4) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP06.BMP") = True Then
                BMP01ONOFF(5) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP07.BMP") = True Then
                BMP01ONOFF(6) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP08.BMP") = True Then
                BMP01ONOFF(7) = 1
                attUP = True
            End If
            If System.IO.File.Exists(FilePathConfigurazioni + "\BMP09.BMP") = True Then
                BMP01ONOFF(8) = 1
                attUP = True
            End If
            If attUP = False Then
                GoTo ScriviWEB
            End If

            Label242.Text = "Invio Loghi BMP in corso..."
            My.Application.DoEvents()
            ' NR_Bitmap is declared outside the loop, so the BarErrr message can still read the
            ' current logo index after a jump.
            Dim NR_Bitmap As Integer = 0
            Dim file_path As String = ""
            Dim larghezza As Long = 0
            Dim altezza As Long = 0
            Dim larghezzafinale As Long = 0
            Dim altezzafinale As Long = 0
            ' Buffer_riga holds one hex string per pixel row, with index 0 for the top row.
            Dim Buffer_riga(511) As String
            Dim p3 As Integer = 0
            Dim impres As Double = 0
            Dim imprebis As Double = 0

            For NR_Bitmap = 0 To 8
                If BMP01ONOFF(NR_Bitmap) = 1 Then
                    ' Buffer_riga has 512 slots, so a logo can be at most 512 rows high.
                    For p3 = 0 To 511
                        ' Buffer_riga is cleared for each logo, because rows are built by
                        ' appending hex digits.
                        Buffer_riga(p3) = ""
                    Next
                    file_path = FilePathConfigurazioni + "\" + "BMP0" + (NR_Bitmap + 1).ToString.Trim + ".BMP"
                    Dim file_per_dim As System.Drawing.Image

                    ' Image.FromFile accepts "/" as the path separator on Windows. The image is
                    ' used only for its size and resolution and as the source of the copy below.
                    file_per_dim = System.Drawing.Image.FromFile(file_path.Replace("\", "/"))
                    larghezza = file_per_dim.Width
                    altezza = file_per_dim.Height
                    ' The original resolution is read so the working copy below keeps it.
                    impres = file_per_dim.HorizontalResolution
                    imprebis = file_per_dim.VerticalResolution
                    ' A width or height of exactly 512 is accepted only on models whose name
                    ' contains HYDRA, RT30 or DCR. Other models stop at BarErrr, as does any
                    ' logo larger than the 512 rows of Buffer_riga.
                    If larghezza > 512 Or altezza > 512 Then GoTo BarErrr
                    ' A logo of exactly 512 in either direction is the largest size accepted, and
                    ' only on the models named below.
                    If larghezza = 512 Or altezza = 512 Then
                        If Modello.ToUpper.Contains("HYDRA") = False And Modello.ToUpper.Contains("RT30") = False And Modello.ToUpper.Contains("DCR") = False Then
                            GoTo BarErrr
                        End If
                    End If
                    larghezzafinale = larghezza
                    altezzafinale = altezza
                    Dim thumb, thumbbis As Bitmap
                    ' Copied at the same size and resolution before the conversion to one bit
                    ' per pixel.
                    thumb = New Bitmap(file_per_dim, CInt(larghezzafinale), CInt(altezzafinale))
                    ' SetResolution copies the original dots per inch onto the new bitmap, which
                    ' otherwise takes a default resolution.
                    thumb.SetResolution(CSng(impres), CSng(imprebis))
                    Dim newsize As New Rectangle(Point.Empty, thumb.Size)
                    ' Converting to 1 bit per pixel makes each byte hold 8 pixels, which is
                    ' why a row takes width / 8 bytes. For example, 384 pixels make 48 bytes,
                    ' sent as 96 hex digits.
                    thumbbis = thumb.Clone(newsize, System.Drawing.Imaging.PixelFormat.Format1bppIndexed) 'BPP colori : 1 in bianco e nero

                    Dim immagine1, immagine2 As Byte
                    ' immagine_binaria is replaced whole by ToArray below, so its initial size of
                    ' 8401 bytes does not limit the logo.
                    Dim immagine_binaria(8400) As Byte

                    Dim p1 As Long = 0
                    Dim rigaBuffer As Integer = 0
                    Dim ip As Integer = 0
                    Dim ip2 As Integer = 0
                    Dim riga_bin As String = ""
                    Dim lunga_fin As String = ""
                    Dim lunga As String = ""
                    Dim valore As Byte
                    ' altezzaCiclo is the row count, and it is used to start rigaBuffer at the
                    ' bottom row.
                    Dim altezzaCiclo As Integer = altezzafinale
                    ' The division is floating point and is rounded on assignment to Integer,
                    ' so the width is expected to be a multiple of 8.
                    Dim LarghezzaBinData As Integer = larghezzafinale / 8
                    Dim bwrk As Boolean
                    Try
                        ' The 1-bit copy is saved as a complete BMP file into memory, so its pixel
                        ' rows can be read at offsets taken from the file header.
                        Dim memorystream As New MemoryStream
                        thumbbis.Save(memorystream, System.Drawing.Imaging.ImageFormat.Bmp)
                        immagine_binaria = memorystream.ToArray
                    Catch ex As Exception
                        ' A save failure jumps to BarErrr, which stops the remaining logos but
                        ' still sends the Ethernet settings.
                        GoTo BarErrr
                    End Try

                    ' In the BMP format, the bytes from offset 10 give where the pixel rows
                    ' start. The lowest three are read here.
                    immagine1 = immagine_binaria(10)
                    immagine2 = immagine_binaria(11)
                    Dim immagine3 As Byte = immagine_binaria(12)

                    p1 = 0
                    If immagine3 > 0 Then
                        p1 = p1 + immagine3 * 65536
                    End If
                    If immagine2 > 0 Then
                        p1 = p1 + immagine2 * 245
                    End If
                    If immagine1 > 0 Then
                        p1 = p1 + immagine1
                    End If

                    bwrk = True
                    ip = 0
                    ip2 = 0
                    ' rigaBuffer starts at the last row, since the first pixel row stored in the
                    ' file is the bottom one of the image.
                    rigaBuffer = altezzaCiclo - 1
                    ' The saved BMP stores its rows from the bottom up. rigaBuffer therefore
                    ' starts at the last row and counts down, so Buffer_riga(0) ends up
                    ' holding the top row, and the loop stops once row 0 is filled. Each row
                    ' takes LarghezzaBinData bytes. BMP rows are padded to a multiple of 4
                    ' bytes, and the padding is skipped. For example, width 384 gives 48
                    ' bytes per row with no padding, while width 200 gives 25 bytes against a
                    ' stored row of 28.
                    While bwrk = True
                        ' p1 is the start of the pixel data, and ip2 the running byte offset from
                        ' it, including the padding bytes that are skipped.
                        valore = immagine_binaria(p1 + ip2)
                        ' Each byte becomes two uppercase hex digits. For example, 5 becomes
                        ' "05", 12 becomes "0C" and 171 becomes "AB".
                        If valore < 10 Then
                            lunga_fin = "0"
                            lunga = valore.ToString.Trim
                        Else
                            riga_bin = Hex(valore)
                            ' Hex returns one digit for the values 10 to 15, so those get a
                            ' leading "0" here. The values 0 to 9 are handled above without Hex.
                            If riga_bin.Length = 2 Then
                                lunga_fin = riga_bin.Substring(0, 1).ToUpper
                                lunga = riga_bin.Substring(1, 1).ToUpper
                            Else
                                lunga_fin = "0"
                                lunga = riga_bin.ToUpper
                            End If
                        End If
                        ' Each byte adds two hex digits to the current row, so a 48-byte row grows
                        ' to 96 characters.
                        Buffer_riga(rigaBuffer) = Buffer_riga(rigaBuffer) + lunga_fin + lunga
                        ip2 = ip2 + 1
                        ' ip counts bytes within the current row. Reaching LarghezzaBinData - 1
                        ' means the row's last byte has just been added.
                        If ip = (LarghezzaBinData - 1) Then
                            ip = 0
                            ' The padding is (4 - LarghezzaBinData Mod 4) Mod 4 bytes. For 25
                            ' bytes per row, 25 Mod 4 is 1, so 3 bytes are skipped. For 48 bytes,
                            ' 48 Mod 4 is 0, and the outer Mod 4 turns 4 into 0.
                            ip2 = ip2 + (4 - LarghezzaBinData Mod 4) Mod 4
                            If rigaBuffer = 0 Then
                                bwrk = False
                            Else
                                rigaBuffer = rigaBuffer - 1
                            End If
                        Else
                            ip = ip + 1
                        End If
                    End While
                    ' hB is the 1-based row number, and each row goes out in its own "$"
                    ' command. There is no busy retry here: any reply other than "00" abandons
                    ' the logos.
                    Dim hB As Integer
                    hB = 1
                    ' The height is sent in every row command, together with the width and the
                    ' logo number, which runs from 1 to 9.
                    Dim altezzaInvio As Integer = CInt(altezzafinale)
                    ' Rows go out in top-to-bottom order, Buffer_riga(0) first, each numbered by
                    ' hB starting from 1.
                    For p3 = 0 To (altezzaInvio - 1)
                        ' For logo BMP02.BMP of 384 by 100 pixels, the first row command is
                        ' "$/2/384/100/1/" followed by 96 hex digits and "//".
                        Comando = "$/" + (NR_Bitmap + 1).ToString.Trim + "/" + larghezzafinale.ToString.Trim + "/" + altezzaInvio.ToString.Trim + "/" + hB.ToString.Trim + "/" + Buffer_riga(p3) + "//"
                        Dim ritBMP As Boolean = False
                        If CommType = 1 Then
                            ritBMP = InviaUnoRS232(Comando)
                        ElseIf CommType = 2 Then
                            ritBMP = InviaUnoUDP(Comando)
                        ElseIf CommType = 3 Then
                            ritBMP = InviaUnoTCP(Comando)
                        ElseIf CommType = 4 Then
                            ritBMP = InviaUnoTCP_DCR(Comando)
                        End If
                        ' A transport failure here goes to BarErrr instead of FineErrore, so the
                        ' Ethernet step still runs.
                        If ritBMP = False Then
                            GoTo BarErrr
                        End If
                        ivaStringetta = RitornaCom.Substring(0, 2)
                        If ivaStringetta <> "00" Then
                            GoTo BarErrr
                        End If
                        hB = hB + 1
                    Next
                End If
            Next
            ' When every logo succeeds, the BarErrr message is skipped and the upload goes
            ' straight to the Ethernet step.
            GoTo ScriviWEB
' Reached when any logo row or file fails. The remaining logos are not sent. This block then falls
' through into ScriviWEB, so the Ethernet parameters are still sent, as the message tells the
' user.
BarErrr:        If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
            End If
            MsgBox("ATTENZIONE!! Scrittura del logo in posizione " + NR_Bitmap.ToString.Trim + " non riuscita! Verificare il file BMP e le sue dimensioni! Premere OK per proseguire nell'invio dei parametri di configurazione Ethernet.", MsgBoxStyle.Critical, "Errore")

            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
' ScriviWEB is reached after the logos are sent or skipped, and after a BarErrr failure on the
' row-by-row path. An FTP failure ends in FineErrore instead.
ScriviWEB:
            Label242.Text = "Invio Parametri Ethernet in corso..."
            My.Application.DoEvents()
            ' Old firmware over TCP gets a trailing "/" after the address string. In every
            ' other case the string is sent as read from the file.
            If CommType = 3 Or CommType = 4 Then
                If ModelloNewFW = False Then
                    ' For IPEthernet "a/b/c/d/e/" on old firmware over TCP, the command is
                    ' "\/1/a/b/c/d/e//".
                    Comando = "\/1/" + IPEthernet + "/"
                Else
                    Comando = "\/1/" + IPEthernet
                End If
            Else
                ' Serial and UDP connections send the string with nothing appended.
                Comando = "\/1/" + IPEthernet
            End If
            K2 = 10
frag3R:         Dim rit3R As Boolean = False
            If CommType = 1 Then
                rit3R = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                rit3R = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                rit3R = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                rit3R = InviaUnoTCP_DCR(Comando)
            End If
            ' The Ethernet command goes last because it can change the network settings in
            ' use. A transport failure here is not reported as an error: everything else has
            ' already been sent, so the user is told that the connection may be lost instead.
            Me.Cursor = Cursors.Default
            ' A False return always gives this warning, never FineErrore, whichever transport is
            ' in use.
            If rit3R = False Then
                Panel28.Visible = False
                Label242.Text = ""
                If BloccaAudio = False Then
                    My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                End If
                MsgBox("ATTENZIONE!! Sono stati inviati tutti i parametri di configurazione alla stampante ma potrebbe non essere più presente la connessione per variazioni dei parametri ethernet! Verificare e, se necessario, chiudere telreRio e riavviarlo con le nuove impostazioni di rete.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then
                    My.Computer.Audio.Stop()
                End If
                LockKey = False
                TastoSeloTec = 0
                SettaColoreTastiTec()
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            End If
            ivaStringetta = RitornaCom.Substring(0, 2)
            ' A reply other than "00" is still treated as an error: "1A" retries, and anything
            ' else ends in Fine.
            If ivaStringetta <> "00" Then
                If ivaStringetta = "1A" Then
                    If K2 = 0 Then
                        GoTo Fine
                    Else
                        K2 = K2 - 1
                        Thread.Sleep(50)
                        GoTo frag3R
                    End If
                End If
                GoTo Fine
            End If
            ' On this success path, every section that was not skipped has been answered with an
            ' accepted code.
            Me.Cursor = Cursors.Default
            Panel28.Visible = False
            Label242.Text = ""
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Invio configurazione alla stampante eseguito con successo.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
' Fine passes the last two-character reply to DammiPostaction before showing MsgCodice and
' MsgDescrizione. The message also includes Label242.Text, so it names the step that was in
' progress.
Fine:           DammiPostaction(ivaStringetta)
            ' From here on, Fine uses the reply code already passed to DammiPostaction, together
            ' with the current status text.
            Me.Cursor = Cursors.Default
            Panel28.Visible = False
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Invio configurazione alla stampante non riuscito! " + Label242.Text + " - Codice: " + MsgCodice + " - " + MsgDescrizione + ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            ' Label242 is cleared only after the message, because the message text includes it.
            Label242.Text = ""
            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub

' Reached when a send function returns False. No reply code is available, so the message is
' generic.
FineErrore:
            ' FineErrore clears Label242 before its message, so, unlike Fine, it does not name the
            ' step that failed.
            Me.Cursor = Cursors.Default
            Panel28.Visible = False
            Label242.Text = ""
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Invio configurazione alla stampante non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub

        End If
' Reached from every parsing check: a missing key, a missing line break or a field out of range.
' All parsing finishes before the first command is sent, so a file refused here leaves the device
' untouched. Unlike a read failure, this path does not delete the file.
ErroreConfigurazione:

        ' This label is reached only through GoTo during parsing. Every path after the first
        ' command ends in Exit Sub before this point.
        Me.Cursor = Cursors.Default
        Panel28.Visible = False
        Label242.Text = ""
        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
        End If
        MsgBox("ATTENZIONE!! File di configurazione corrotto! La richiesta di salvataggio configurazione su stampante è abbandonata.", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then
            My.Computer.Audio.Stop()
        End If
        LockKey = False
        TastoSeloTec = 0
        SettaColoreTastiTec()
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub

    End Sub

#End Region


#End Region
End Class
