' Sends a selected XML file to the revenue agency (A.d.E. in the messages) through a batch script,
' shows the outcome, and prepares a data-entry panel with a random nine-character code.
' Button4_Click takes a file name from ListBox2 and the folder from Label43, and copies the file
' to a fixed name under AppPath. It then starts a script and polls for a response file, reads a
' few tag values from it as plain text and, on acceptance, renames the sent file so it drops out
' of the list. SeleTX picks the branch, the script, the file names and the list filter. Both
' handlers play sounds only while BloccaAudio is False.
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Ports
Imports System.IO.StringWriter
Imports System.Drawing.Printing
Imports System.Xml
Imports System.Xml.Serialization
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handler flow: three guards (empty list, no selection, file gone), a Yes/No confirmation that
    ''' defaults to No, then one of two near-identical send branches chosen by SeleTX, and finally a
    ''' message and, after an acceptance, a list refresh. Each guard exits before any file under
    ''' AppPath is touched.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click

        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If

        If ListBox2.Items.Count = 0 Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Nessun file XML in elenco!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            Exit Sub
        End If

        ' SelectedIndex is -1 when nothing is selected; focus goes back to the list so the user
        ' can pick a file straight away.
        If ListBox2.SelectedIndex = -1 Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Selezionare nell'elenco il file XML da trasmettere all'A.d.E!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            ListBox2.Focus()
            Exit Sub
        End If

        ' Label43 holds the folder and the list holds bare file names, so Path.Combine joins them:
        ' C:\Out and AzzeramentoE_1.xml give C:\Out\AzzeramentoE_1.xml.
        Dim filePath As String = Label43.Text
        Dim fileName As String = ListBox2.Items(ListBox2.SelectedIndex).ToString.Trim
        Dim fullfilePath As String = Path.Combine(filePath, fileName)

        ' The list is filled earlier and can be stale, so the file is checked again just before
        ' sending.
        If File.Exists(fullfilePath) = False Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Il file XML indicato non è più presente nella cartella selezionata!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            Exit Sub
        End If

        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        End If

        ' SeleTX = 1 words the prompt for a receipts file and any other value for a lottery file;
        ' DefaultButton2 makes No the default, so pressing Enter cancels.
        Dim StrModal2_Risposta As MsgBoxResult
        If SeleTX = 1 Then
            StrModal2_Risposta = MsgBox("ATTENZIONE!! Si conferma l'invio del file XML " & fileName & " dei corrispettivi all'A.d.E?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        Else
            StrModal2_Risposta = MsgBox("ATTENZIONE!! Si conferma l'invio del file XML " & fileName & " Lotteria all'A.d.E?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        End If
        If BloccaAudio = False Then
            My.Computer.Audio.Stop()
        End If
        If StrModal2_Risposta = MsgBoxResult.No Then
            Exit Sub
        End If

        ' AzzeramentoOK means the file was accepted and renamed, and it drives the list refresh;
        ' AzzeramentoKO means the send or the parse failed, and it selects the failure message.
        ' strModal4_errore carries the NumElementi count, not an error.
        Dim strModal4_erroreEsteso As String = ""
        Dim strModal4_pos As Integer = 0
        Dim strModal4_nomeXMLE As String = ""
        Dim AzzeramentoOK As Boolean = False
        Dim AzzeramentoKO As Boolean = False
        Dim strModal4_nomeXMLER As String = ""
        Dim strModal4_numerodoc As String = ""
        Dim strModal4_erroreDesc As String = ""
        Dim strModal4_esito As String = ""
        Dim strModal4_errore As String = ""
        Dim strModal4_erroreBE As String = ""
        Dim strModal4_erroreCod As String = ""

        Dim StrModal2_NumErrore As Integer = 0

        ' Pumps pending messages so the wait cursor and the Panel24 status text are painted before
        ' the blocking work starts.
        My.Application.DoEvents()
        Me.Cursor = Cursors.WaitCursor
        Label223.Text = "Preparazione file XML per invio. Attendere..."
        Panel24.Visible = True

        ' SeleTX = 2 takes the lottery path with output1.xml, input1.xml and TXcurl_lotteria.bat;
        ' any other value takes the receipts path with output.xml, input.xml and TXcurl.bat.
        If SeleTX = 2 Then

            Try
                ' Name for the sent file after acceptance: Lotteria_DCL10_E_7.xml becomes
                ' Lotteria_DCL10_TX_7.xml, which no longer passes the _E_ refresh filter. The
                ' response file is saved as Esito_ followed by the original name.
                strModal4_nomeXMLE = fileName.Replace("_E_", "_TX_")
                strModal4_nomeXMLER = "Esito_" & fileName

                ' File.Copy without the overwrite flag throws if the target exists, so the
                ' previous output1.xml is removed first.
                If File.Exists(AppPath & "\output1.xml") = True Then
                    File.Delete(AppPath & "\output1.xml")
                End If
                File.Copy(fullfilePath, AppPath & "\output1.xml")

                My.Application.DoEvents()
                Label223.Text = "Invio file XML Lotteria " & fileName & " all'A.d.E. Attendere..."

                ' A leftover input1.xml would end the wait loop at once with an old response, so
                ' it is deleted before the script starts.
                If File.Exists(AppPath & "\input1.xml") = True Then
                    File.Delete(AppPath & "\input1.xml")
                End If

                ' With UseShellExecute False and no WorkingDirectory, the script inherits this
                ' process's current directory, so setting it to AppPath makes relative names in
                ' the script resolve there. LastPath is put back after the wait, and also before a
                ' start failure is rethrown.
                Dim LastPath As String = Directory.GetCurrentDirectory()
                Directory.SetCurrentDirectory(AppPath)

                ' Disposing the Process object neither waits for the script nor stops it; the
                ' script keeps running. A failure to start goes to the outer handler.
                Using ffsp As New Process
                    Try
                        ffsp.StartInfo.UseShellExecute = False
                        ffsp.StartInfo.FileName = AppPath & "\TXcurl_lotteria.bat"
                        ffsp.StartInfo.CreateNoWindow = True
                        ffsp.Start()
                    Catch ex As Exception
                        Directory.SetCurrentDirectory(LastPath)
                        Throw
                    End Try
                End Using

                ' Polls every 6 seconds and leaves only once input1.xml exists. Sleep blocks the
                ' UI thread, and the DoEvents at the top of each pass lets the form repaint
                ' between sleeps.
                Dim fCOn As Boolean = True
                Do While fCOn = True 'attesa risposta

                    My.Application.DoEvents()

                    Label223.Text = "Attesa risposta dal cloud dell'agenzia delle entrate. Attendere..."
                    System.Threading.Thread.Sleep(6000)

                    If File.Exists(AppPath & "\input1.xml") = True Then
                        fCOn = False
                    End If

                Loop

                My.Application.DoEvents()
                Label223.Text = "XML DCL10 Lotteria, verifica della risposta. Attendere..."
                Directory.SetCurrentDirectory(LastPath)

                ' Fixed 3-second pause between seeing input1.xml and opening it, so the file is
                ' not read while it is still being written.
                System.Threading.Thread.Sleep(3000)

                Dim strModal4_testo As String = ""
                ' ReadToEnd consumes the whole stream, so the loop body runs once for a non-empty
                ' file and not at all for an empty one, which leaves strModal4_testo empty.
                Using sr1 As New StreamReader(AppPath & "\input1.xml")
                    Do While (sr1.EndOfStream = False)
                        strModal4_testo = sr1.ReadToEnd
                    Loop
                    sr1.Close()
                End Using

                ' An empty response skips all parsing: AzzeramentoKO stays False, and the response
                ' file is still moved beside the sent file below.
                If strModal4_testo.Length > 0 Then

                    strModal4_numerodoc = ""
                    ' Each value is found by text search, not by XML parsing. The offset is the
                    ' opening tag's length (14 for <IdOperazione>), and the value runs to the next
                    ' "</": <IdOperazione> 123 </IdOperazione> gives 123 after Trim. Only the
                    ' first occurrence is read, and a missing "</" makes Substring throw into the
                    ' Catch, which reports a failed send.
                    strModal4_pos = strModal4_testo.IndexOf("<IdOperazione>")
                    If strModal4_pos > -1 Then
                        strModal4_numerodoc = strModal4_testo.Substring(strModal4_pos + 14)
                        strModal4_pos = strModal4_numerodoc.IndexOf("</")
                        strModal4_numerodoc = strModal4_numerodoc.Substring(0, strModal4_pos).Trim
                    End If

                    strModal4_errore = ""
                    ' The NumElementi value goes into strModal4_errore and is quoted in the
                    ' success text as the number of documents; 13 is the length of <NumElementi>.
                    strModal4_pos = strModal4_testo.IndexOf("<NumElementi>")
                    If strModal4_pos > -1 Then
                        strModal4_errore = strModal4_testo.Substring(strModal4_pos + 13)
                        strModal4_pos = strModal4_errore.IndexOf("</")
                        strModal4_errore = strModal4_errore.Substring(0, strModal4_pos).Trim
                    End If

                    strModal4_esito = ""
                    ' Esito selects the outcome. AC and SE rename the file as sent, SC reads the
                    ' error code, and any other value, including a missing tag, marks the send as
                    ' failed.
                    strModal4_pos = strModal4_testo.IndexOf("<Esito>")
                    If strModal4_pos > -1 Then
                        strModal4_esito = strModal4_testo.Substring(strModal4_pos + 7)
                        strModal4_pos = strModal4_esito.IndexOf("</")
                        strModal4_esito = strModal4_esito.Substring(0, strModal4_pos).Trim
                    End If

                    If strModal4_esito = "AC" Then
                        strModal4_erroreEsteso = "Il file XML Lotteria " & fileName & " è stato inviato con successo e ricevuto dall'A.d.E. con ID " & strModal4_numerodoc & ". Tutti i " & strModal4_errore & " Documenti contenuti nel file sono stati accettati. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "  e rinominato il file " & fileName & " in " & strModal4_nomeXMLE & "."
                        AzzeramentoOK = True
                        If File.Exists(Path.Combine(filePath, strModal4_nomeXMLE)) = True Then
                            File.Delete(Path.Combine(filePath, strModal4_nomeXMLE))
                        End If
                        File.Move(fullfilePath, Path.Combine(filePath, strModal4_nomeXMLE))
                    ElseIf strModal4_esito = "SE" Then
                        strModal4_erroreEsteso = "Il file XML Lotteria " & fileName & " è stato inviato con successo e ricevuto dall'A.d.E. con ID " & strModal4_numerodoc & ". Alcuni Documenti contenuti nel file non sono però stati accettati. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "  e rinominato il file " & fileName & " in " & strModal4_nomeXMLE & ". Verificare nel file di risposta i dati dei Documenti non accettati."
                        AzzeramentoOK = True
                        If File.Exists(Path.Combine(filePath, strModal4_nomeXMLE)) = True Then
                            File.Delete(Path.Combine(filePath, strModal4_nomeXMLE))
                        End If
                        File.Move(fullfilePath, Path.Combine(filePath, strModal4_nomeXMLE))
                    ElseIf strModal4_esito = "SC" Then
                        ' Only the first <Errore> block is used, and Codice and Descrizione are
                        ' searched in the text that follows it. With no Codice,
                        ' StrModal2_NumErrore stays 0; a non-numeric code makes Convert.ToInt32
                        ' throw into the Catch.
                        StrModal2_NumErrore = 0
                        strModal4_erroreCod = ""
                        strModal4_erroreDesc = ""
                        strModal4_pos = strModal4_testo.IndexOf("<Errore>")
                        If strModal4_pos > -1 Then
                            strModal4_erroreBE = strModal4_testo.Substring(strModal4_pos + 8)
                            strModal4_pos = strModal4_erroreBE.IndexOf("<Codice>")
                            If strModal4_pos > -1 Then
                                strModal4_erroreCod = strModal4_erroreBE.Substring(strModal4_pos + 8)
                                strModal4_pos = strModal4_erroreCod.IndexOf("</")
                                strModal4_erroreCod = strModal4_erroreCod.Substring(0, strModal4_pos).Trim
                                StrModal2_NumErrore = Convert.ToInt32(strModal4_erroreCod)
                            End If
                            strModal4_pos = strModal4_erroreBE.IndexOf("<Descrizione>")
                            If strModal4_pos > -1 Then
                                strModal4_erroreDesc = strModal4_erroreBE.Substring(strModal4_pos + 13)
                                strModal4_pos = strModal4_erroreDesc.IndexOf("</")
                                strModal4_erroreDesc = strModal4_erroreDesc.Substring(0, strModal4_pos).Trim
                            End If
                        End If
                        strModal4_erroreEsteso = "Il file XML Lotteria " & fileName & " è stato inviato ma è stato rifiutato dall'A.d.E. con ID: " & strModal4_numerodoc & "! ERRORE: " & strModal4_erroreCod & " - " & strModal4_erroreDesc & ". "
                        ' Code classes: 0, 200–209, 300–306 and 99999 are reported as final
                        ' rejections. 307, 308 and 215 replace the whole message with an
                        ' acceptance and rename the file. Any other code is reported as temporary
                        ' and leaves the file under its _E_ name so it can be sent again. For
                        ' example, 305 is final, 307 is accepted and 250 is temporary.
                        If StrModal2_NumErrore = 0 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore > 199 And StrModal2_NumErrore < 210 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore > 299 And StrModal2_NumErrore < 307 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore = 99999 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore = 307 Or StrModal2_NumErrore = 308 Or StrModal2_NumErrore = 215 Then
                            strModal4_erroreEsteso = "Il file XML Lotteria è stato inviato con successo e ricevuto dall'A.d.E. con ID " & strModal4_numerodoc & " nonostante che nella risposta sia indicato ERRORE: " & strModal4_erroreCod & " - " & strModal4_erroreDesc & ". Tutti i " & strModal4_errore & " Documenti contenuti nel file sono stati accettati. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "  e rinominato il file " & fileName & " in " & strModal4_nomeXMLE & "."
                            AzzeramentoOK = True
                            If File.Exists(Path.Combine(filePath, strModal4_nomeXMLE)) = True Then
                                File.Delete(Path.Combine(filePath, strModal4_nomeXMLE))
                            End If
                            File.Move(fullfilePath, Path.Combine(filePath, strModal4_nomeXMLE))
                        Else
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "Si tratta di un errore temporaneo non condizionato dal contenuto del file XML. Si consiglia pertanto di attendere e poi riprovare. Nel frattempo è stato salvato il file XML di risposta " & strModal4_nomeXMLER & " consultabile per verificare l'errore restituito."
                        End If
                    Else
                        ' An unrecognised or missing Esito gives the generic failure message,
                        ' although the response is still saved below.
                        AzzeramentoKO = True
                    End If
                End If

                ' Runs for every parsed outcome. The response is moved into the data folder as
                ' Esito_ plus the file name, replacing an earlier response for the same file, and
                ' moving it leaves no input1.xml behind for the next send's wait loop.
                If File.Exists(Path.Combine(filePath, strModal4_nomeXMLER)) = True Then
                    File.Delete(Path.Combine(filePath, strModal4_nomeXMLER))
                End If
                File.Move(AppPath & "\input1.xml", Path.Combine(filePath, strModal4_nomeXMLER))

            Catch ex As Exception
                ' Any exception from copying, starting the script, parsing or moving lands here.
                ' AzzeramentoOK is reset so the list is not refreshed, even if the sent file had
                ' already been renamed.
                AzzeramentoKO = True
                AzzeramentoOK = False
            End Try

        Else

            Try

                ' Receipts naming: AzzeramentoE_12.xml becomes AzzeramentoTX_12.xml, which takes
                ' it out of the AzzeramentoE_*.xml refresh filter.
                strModal4_nomeXMLE = fileName.Replace("AzzeramentoE_", "AzzeramentoTX_")
                strModal4_nomeXMLER = "Esito_" & fileName

                ' Same copy, cleanup, script start and wait steps as the lottery branch, with
                ' output.xml, input.xml and TXcurl.bat, and for the same reasons.
                If File.Exists(AppPath & "\output.xml") = True Then
                    File.Delete(AppPath & "\output.xml")
                End If
                File.Copy(fullfilePath, AppPath & "\output.xml")

                My.Application.DoEvents()
                Label223.Text = "Invio file XML dei Corrispettivi " & fileName & " all'A.d.E. Attendere..."

                If File.Exists(AppPath & "\input.xml") = True Then
                    File.Delete(AppPath & "\input.xml")
                End If

                Dim LastPath As String = Directory.GetCurrentDirectory()
                Directory.SetCurrentDirectory(AppPath)

                Using ffsp As New Process
                    Try
                        ffsp.StartInfo.UseShellExecute = False
                        ffsp.StartInfo.FileName = AppPath & "\TXcurl.bat"
                        ffsp.StartInfo.CreateNoWindow = True
                        ffsp.Start()
                    Catch ex As Exception
                        Directory.SetCurrentDirectory(LastPath)
                        Throw
                    End Try
                End Using

                Dim fCOn As Boolean = True

                fCOn = True
                ' Exits only when the script's input.xml appears in AppPath, checking every 6
                ' seconds.
                Do While fCOn = True 'attesa risposta

                    My.Application.DoEvents()

                    Label223.Text = "Attesa risposta dal cloud dell'agenzia delle entrate. Attendere..."
                    System.Threading.Thread.Sleep(6000)

                    If File.Exists(AppPath & "\input.xml") = True Then
                        fCOn = False
                    End If

                Loop

                My.Application.DoEvents()
                Label223.Text = "XML Corrispettivi, verifica della risposta. Attendere..."
                Directory.SetCurrentDirectory(LastPath)

                System.Threading.Thread.Sleep(3000)

                Dim strModal4_testo As String = ""
                Dim strModal4_errori As Boolean = False
                Using sr4 As New StreamReader(AppPath & "\input.xml")
                    Do While (sr4.EndOfStream = False)
                        strModal4_testo = sr4.ReadToEnd
                    Loop
                    sr4.Close()
                End Using

                If strModal4_testo.Length > 0 Then

                    strModal4_numerodoc = ""
                    strModal4_pos = strModal4_testo.IndexOf("<IdOperazione>")
                    If strModal4_pos > -1 Then
                        strModal4_numerodoc = strModal4_testo.Substring(strModal4_pos + 14)
                        strModal4_pos = strModal4_numerodoc.IndexOf("</")
                        strModal4_numerodoc = strModal4_numerodoc.Substring(0, strModal4_pos).Trim
                    End If

                    ' Here success is decided by the absence of an <Errori> tag rather than by
                    ' Esito. When the tag is present, the first <Errore> is parsed and classified
                    ' with the same code ranges as the lottery branch.
                    strModal4_pos = strModal4_testo.IndexOf("<Errori>")
                    If strModal4_pos > -1 Then

                        strModal4_errori = True

                        StrModal2_NumErrore = 0
                        strModal4_erroreCod = ""
                        strModal4_erroreDesc = ""
                        strModal4_pos = strModal4_testo.IndexOf("<Errore>")
                        If strModal4_pos > -1 Then
                            strModal4_erroreBE = strModal4_testo.Substring(strModal4_pos + 8)
                            strModal4_pos = strModal4_erroreBE.IndexOf("<Codice>")
                            If strModal4_pos > -1 Then
                                strModal4_erroreCod = strModal4_erroreBE.Substring(strModal4_pos + 8)
                                strModal4_pos = strModal4_erroreCod.IndexOf("</")
                                strModal4_erroreCod = strModal4_erroreCod.Substring(0, strModal4_pos).Trim
                                StrModal2_NumErrore = Convert.ToInt32(strModal4_erroreCod)
                            End If
                            strModal4_pos = strModal4_erroreBE.IndexOf("<Descrizione>")
                            If strModal4_pos > -1 Then
                                strModal4_erroreDesc = strModal4_erroreBE.Substring(strModal4_pos + 13)
                                strModal4_pos = strModal4_erroreDesc.IndexOf("</")
                                strModal4_erroreDesc = strModal4_erroreDesc.Substring(0, strModal4_pos).Trim
                            End If
                        End If
                        strModal4_erroreEsteso = "Il file XML dei Corrispettivi " & fileName & " è stato inviato ma è stato rifiutato dall'A.d.E. con ID: " & strModal4_numerodoc & "! ERRORE: " & strModal4_erroreCod & " - " & strModal4_erroreDesc & ". "
                        If StrModal2_NumErrore = 0 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore > 199 And StrModal2_NumErrore < 210 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore > 299 And StrModal2_NumErrore < 307 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore = 99999 Then
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "L'Errore è bloccante e il file XML non deve essere reinviato perchè causerebbe lo stesso errore. E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "."
                        ElseIf StrModal2_NumErrore = 307 Or StrModal2_NumErrore = 308 Or StrModal2_NumErrore = 215 Then
                            strModal4_erroreEsteso = "Il file XML dei Corrispettivi " & fileName & " è stato inviato con successo e ricevuto dall'A.d.E. con ID " & strModal4_numerodoc & " nonostante che nella risposta sia indicato ERRORE: " & strModal4_erroreCod & " - " & strModal4_erroreDesc & ". E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "  e rinominato il file " & fileName & " in " & strModal4_nomeXMLE & "."
                            AzzeramentoOK = True
                            If File.Exists(Path.Combine(filePath, strModal4_nomeXMLE)) = True Then
                                File.Delete(Path.Combine(filePath, strModal4_nomeXMLE))
                            End If
                            File.Move(fullfilePath, Path.Combine(filePath, strModal4_nomeXMLE))
                        Else
                            strModal4_erroreEsteso = strModal4_erroreEsteso & "Si tratta di un errore temporaneo non condizionato dal contenuto del file XML. Si consiglia pertanto di attendere e poi riprovare. Nel frattempo è stato salvato il file XML di risposta " & strModal4_nomeXMLER & " consultabile per verificare l'errore restituito."
                        End If
                    Else
                        ' No <Errori> tag: the file is treated as accepted and renamed. An empty
                        ' or unexpected response body also reaches this branch if it lacks that
                        ' tag.
                        strModal4_erroreEsteso = "Il file XML dei Corrispettivi " & fileName & " è stato inviato con successo e ricevuto dall'A.d.E. con ID " & strModal4_numerodoc & ". E' stato salvato il file XML di risposta " & strModal4_nomeXMLER & "  e rinominato il file " & fileName & " in " & strModal4_nomeXMLE & "."
                        AzzeramentoOK = True
                        If File.Exists(Path.Combine(filePath, strModal4_nomeXMLE)) = True Then
                            File.Delete(Path.Combine(filePath, strModal4_nomeXMLE))
                        End If
                        File.Move(fullfilePath, Path.Combine(filePath, strModal4_nomeXMLE))
                    End If

                End If

                ' As in the lottery branch, input.xml is moved to Esito_ plus the file name,
                ' replacing any earlier response for that file.
                If File.Exists(Path.Combine(filePath, strModal4_nomeXMLER)) = True Then
                    File.Delete(Path.Combine(filePath, strModal4_nomeXMLER))
                End If
                File.Move(AppPath & "\input.xml", Path.Combine(filePath, strModal4_nomeXMLER))

            Catch ex As Exception
                AzzeramentoKO = True
                AzzeramentoOK = False
            End Try

        End If

        ' Restores the cursor and hides the status panel before any message box, whatever the
        ' outcome.
        Me.Cursor = Cursors.Default
        Label223.Text = ""
        Panel24.Visible = False

        ' When AzzeramentoKO is False, the composed text is shown as a warning for acceptances and
        ' rejections alike; when it is True, only the generic failure message is shown.
        If AzzeramentoKO = False Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! " & strModal4_erroreEsteso, MsgBoxStyle.Exclamation, "Avviso")
        Else
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            End If
            MsgBox("ATTENZIONE!! Invio del file XML non riuscito!", MsgBoxStyle.Critical, "Errore")
        End If

        If BloccaAudio = False Then
            My.Computer.Audio.Stop()
        End If
        ' After an acceptance the list is rebuilt from the folder instead of removing one item, so
        ' renamed files drop out, files added meanwhile appear, and the selection is cleared.
        ' SeleTX = 1 lists AzzeramentoE_*.xml. Otherwise Lotteria_DCL10*.xml names are listed if
        ' they contain _E_ in any letter case, which excludes the renamed _TX_ files.
        If AzzeramentoOK = True Then
            ListBox2.Items.Clear()
            Dim di As New IO.DirectoryInfo(filePath)
            If SeleTX = 1 Then
                Dim aryFi As IO.FileInfo() = di.GetFiles("AzzeramentoE_*.xml")
                Dim fi As IO.FileInfo
                For Each fi In aryFi
                    ListBox2.Items.Add(fi.Name)
                Next
            Else
                Dim aryFi As IO.FileInfo() = di.GetFiles("Lotteria_DCL10*.xml")
                Dim fi As IO.FileInfo
                For Each fi In aryFi
                    If fi.Name.ToUpper.Contains("_E_") = True Then
                        ListBox2.Items.Add(fi.Name)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens Panel4 for a new entry. It is refused unless ModelloNewFW is True, and it sets
    ''' TastoSelo to 13 before calling SettaColoreTasti and ChiudiPannelliMain. It then clears the
    ''' text boxes and fills TextBox11 and TextBox2 with a fresh random code.
    ''' </summary>
    Private Sub Button215_Click(sender As System.Object, e As System.EventArgs) Handles Button215.Click

        If BloccaAudio = False Then
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If

        If ModelloNewFW = False Then
            If BloccaAudio = False Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Funzione non prevista per il Firmware installato sulla RT connessa!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then
                My.Computer.Audio.Stop()
            End If
            Exit Sub
        End If

        ' Button6 and Button8 (mail) are shown with this panel.
        Button6.Visible = True
        Button8.Visible = True

        Dim MetodoBo As Integer = 0

        TastoSelo = 13

        SettaColoreTasti()

        ChiudiPannelliMain()

        TextBox11.Text = ""

        TextBox1.Text = ""
        TextBox2.Text = ""
        Label49.Visible = True
        TextBox3.Text = ""
        TextBox3.Enabled = True
        TextBox3.Visible = True
        TextBox4.Text = ""
        TextBox5.Text = ""

        ' Builds a 9-character code from 36 symbols. Next(0, 36) returns 0 to 35, always a valid
        ' index into chars, so pos = 10 picks A; there are 36^9 possible codes.
        Dim chars = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim casuale = New Random()

        Dim result As String = ""
        Dim pos As Integer = 0
        Dim w As Integer = 0

        For w = 1 To 9
            pos = casuale.Next(0, 36)
            result = result & chars.Substring(pos, 1)
        Next

        ' The same code goes into TextBox11 and TextBox2, and both are disabled so it cannot be
        ' edited. InseManuale False and the INSERIMENTO MANUALE caption put the panel in automatic
        ' mode, with the button offering the switch to manual entry.
        TextBox11.Text = result
        TextBox2.Text = result
        InseManuale = False
        Button9.Text = "INSERIMENTO MANUALE"
        TextBox2.Enabled = False
        TextBox4.Enabled = True
        TextBox5.Enabled = True
        TextBox11.Enabled = False
        ' Button10 is both disabled and hidden while this panel is open in automatic mode.
        Button10.Enabled = False
        Button10.Visible = False
        Panel4.Enabled = True
        Panel4.Visible = True

        TextBox1.Focus()

    End Sub

End Class
