' Part of the main form that watches an RT fiscal printer over a serial port (CommType 1), UDP (2)
' or TCP (3 and 4) and runs the form's background workers. Timer_Check_Tick is the polling loop.
' While the printer is not connected it opens the channel and sends a check with argument 1, then
' handles the printer's inactive period. Once connected it first sends the initial data request,
' then periodic checks with argument 2. StampanteOn and StampanteOff swap the status icon and
' start or stop the Importa worker. Close_Worker stops every worker and channel, and linit keeps
' the option handlers from running inside each other.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports System.Threading
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Net.Dns
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports IO = System.IO
Imports System.Security.Permissions

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    '                                1=invio scontrini computerizzati, 
    '                                2=invio documenti standard, 
    '                                3=disattivato


    '0 = 'Box3' 
    '1 = 'Box4'

    Private Sub LoadEstensioni()

        'ricavo le estensioni da ricercare e le inserisco in ListBox5
        ListBox5.Items.Clear()
        ' BufferEst is rebuilt from scratch on every call, so a missing file leaves both ListBox5
        ' and the buffer empty, the same state the error path below produces, but without any
        ' message.
        BufferEst = ""

        Dim filepath As String = Module1.AppPath + "\FileExt.ini"
        Dim esiste As Boolean
        Dim strLine As String
        Dim CharX As Integer
        Dim msg As System.Exception
        Dim Estens As String
        Dim ErroreFile As Boolean

        esiste = IO.File.Exists(filepath)

        If esiste = False Then
            Exit Sub
        End If

        CharX = 0
        strLine = ""
        Estens = ""
        ErroreFile = False

        Try
            Using database_file_reader As IO.StreamReader = New IO.StreamReader(filepath)

                Do Until database_file_reader.EndOfStream

                    strLine = database_file_reader.ReadLine

                    ' Empty lines are skipped here, which also keeps the Substring(0, 1) below
                    ' from throwing on a zero-length line.
                    If strLine.Length > 0 Then              '= esclude le righe senza caratteri
                        If strLine.Substring(0, 1) = "[" Then     '= seleziona le estensioni
                            ' InStr is 1-based and finds the first "]": for "[pdf]" CharX is 5,
                            ' and a line with "[" but no "]" gives 0 and is ignored.
                            CharX = InStr(1, strLine, "]", CompareMethod.Text)
                            If CharX > 0 Then             '= esclude le righe senza caratteri di fine estensione

                                ' Substring(0, CharX - 1) keeps everything before "]", including
                                ' "[", and Substring(1) then drops the "[": "[pdf]" gives "[pdf"
                                ' and then "pdf". Trim runs before the "[" is removed, so spaces
                                ' right after "[" are kept, and "[]" yields an empty entry.
                                strLine = strLine.Substring(0, CharX - 1).Trim     ' Dal primo carattere all'ultimo
                                strLine = strLine.Substring(1)  'dal primo carattere a sin

                                ListBox5.Items.Add(strLine)

                                ' The buffer holds each extension upper-cased, with a leading dot
                                ' and a trailing bar, while ListBox5 keeps the case from the file:
                                ' the lines [pdf] and [Txt] give ".PDF|.TXT|".
                                BufferEst = BufferEst + "." + strLine.ToUpper + "|"

                            End If
                        End If

                    End If

                Loop

                database_file_reader.Close()

            End Using

        Catch msg
            ' Any read error lands here, including one part-way through the file after some
            ' extensions were already added.
            ErroreFile = True
        End Try

        ' On error the list and the buffer are both emptied, so no partial set of extensions
        ' survives and the two stay consistent.
        If ErroreFile Then
            MsgBox("ATTENZIONE!! File Estensioni corrotto! Saranno accettate tutte le Estensioni per i file da ricercare.", MsgBoxStyle.Exclamation, "Avviso")
            ListBox5.Items.Clear()
            BufferEst = ""
        End If

    End Sub

    Private Sub StartDaiFumetto()

        ' With FumettoAttivo at 0 the method returns before touching any flag, so FumettoAperto
        ' and FumettoTipo are not reset either.
        If FumettoAttivo = 0 Then Exit Sub     'evita il riavvio in caso FumettoAttivo = 0

        If Module1.DaiFumettoAttivo = False Then

            ' The stop request that StopDaiFumetto sets is cleared before the worker starts, along
            ' with the busy flag, so a new run does not begin with an old stop request.
            Module1.lChiudiDaiFumetto = False
            Module1.DaiFumettobusy = False
            ' DaiFumettoAttivo is set before RunWorkerAsync and tested above, so a second call
            ' does not start the worker again while it is flagged as running; RunWorkerAsync on a
            ' busy BackgroundWorker would throw.
            Module1.DaiFumettoAttivo = True

            Me.DaiFumetto.WorkerReportsProgress = True
            Me.DaiFumetto.WorkerSupportsCancellation = True
            Me.DaiFumetto.RunWorkerAsync()

        End If

        'viene stabilito così l'ultimo tipo di FumettoAperto che verrà testato quando torna '=
        Me.FumettoAperto = False  'il FumettoAperto non c'è più
        Me.FumettoTipo = 0    'il tipo del FumettoAperto visualizzato è quello standard '=

    End Sub

    Private Sub StopDaiFumetto()

        ' A FumettoAttivo value of 1 keeps the worker running: this method then does nothing, and
        ' that includes calls from Close_Worker.
        If Me.FumettoAttivo = 1 Then Exit Sub

        If Module1.DaiFumettoAttivo = True Then

            ' The stop is requested both through the shared module flag and through CancelAsync.
            ' The method sleeps only 10 ms and does not loop until IsBusy turns False, unlike the
            ' loops in Close_Worker.
            If Me.DaiFumetto.IsBusy = True Then
                Module1.lChiudiDaiFumetto = True
                Me.DaiFumetto.CancelAsync()
                System.Threading.Thread.Sleep(10)
            End If
            Module1.DaiFumettoAttivo = False

            Me.FumettoTipo = 0    '= per sapere quale tipo di FumettoAperto è visualizzatto ='
            Me.FumettoAperto = False '= lo stato del FumettoAperto '=

        End If

    End Sub

    ''' <summary>
    ''' Shuts down, in this order, the Importa worker, the UDP server, the TCP connection, the
    ''' CheckCodaServer worker and DaiFumetto. Each worker part runs only when its own active flag
    ''' is set, and each clears that flag when done.
    ''' </summary>
    Private Sub Close_Worker()

        If Module1.ImportaAttivo = True Then
            If Me.Importa.IsBusy = True Then
                Me.Cursor = Cursors.WaitCursor
                Do Until Me.Importa.IsBusy = False
                    ' BackgroundWorker reports completion through the UI thread's message loop, so
                    ' without DoEvents IsBusy would not turn False while this loop holds the
                    ' thread. The stop flag and CancelAsync are repeated on every pass.
                    My.Application.DoEvents()

                    Module1.lChiudiImporta = True

                    Me.Importa.CancelAsync()
                    System.Threading.Thread.Sleep(10)

                Loop
                Me.Cursor = Cursors.Default
            End If
            Module1.ImportaAttivo = False
        End If

        ' The UDP worker is stopped the same way before its client is closed. Errors from Close
        ' are swallowed, so a client that is already closed does not abort the shutdown.
        If ServizioUDPattivo = True Then
            If Me.ServerUDP.IsBusy = True Then
                Me.Cursor = Cursors.WaitCursor
                Do Until Me.ServerUDP.IsBusy = False
                    My.Application.DoEvents()
                    Me.ChiudiServizioUDP = True
                    Me.ServerUDP.CancelAsync()
                    System.Threading.Thread.Sleep(20)
                Loop
                Me.Cursor = Cursors.Default
            End If
            ServizioUDPattivo = False

            Try
                Me.RXUdpClient.Close()
            Catch ex As Exception
            End Try

        End If

        If Me.ServizioTCPattivo = True Then

            ' The TCP part has no worker to wait for: the flag is cleared first, then the stream
            ' is closed before the client, and any error is ignored.
            Me.ServizioTCPattivo = False

            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception
            End Try

        End If

        If Me.CheckCodaServerAttivo = True Then
            If Me.CheckCodaServer.IsBusy = True Then
                Me.Cursor = Cursors.WaitCursor
                Do Until Me.CheckCodaServer.IsBusy = False
                    My.Application.DoEvents()
                    Me.lChiudiCheckCodaServer = True
                    Me.CheckCodaServer.CancelAsync()
                    System.Threading.Thread.Sleep(20)
                Loop
                Me.Cursor = Cursors.Default
            End If
            Me.CheckCodaServerAttivo = False
        End If

        ' This goes through StopDaiFumetto, so when FumettoAttivo is 1 that worker is left
        ' running.
        If Module1.DaiFumettoAttivo = True Then
            Me.StopDaiFumetto()
        End If

        ' The cursor is reset again so every exit path, including the ones with no busy worker,
        ' ends with the default cursor.
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets which group of controls is usable: checked enables Label62/63, NumericUpDown9 and
    ''' ComboBox50 and disables Label64/65 and NumericUpDown6, 7, 8, 10 and 11; unchecked does the
    ''' reverse.
    ''' </summary>
    Private Sub RadioButton11_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton11.CheckedChanged

        ' linit is the shared guard: while it is True, every handler here returns at once. That
        ' blocks nested runs and lets other code change controls without these side effects.
        If linit = True Then Exit Sub

        linit = True

        If RadioButton11.Checked = True Then
            Label62.Enabled = True
            Label63.Enabled = True
            Me.NumericUpDown9.Enabled = True
            Me.ComboBox50.Enabled = True
            Label64.Enabled = False
            Label65.Enabled = False
            Me.NumericUpDown6.Enabled = False
            Me.NumericUpDown7.Enabled = False
            Me.NumericUpDown8.Enabled = False
            Me.NumericUpDown10.Enabled = False
            Me.NumericUpDown11.Enabled = False
        Else
            Label62.Enabled = False
            Label63.Enabled = False
            Me.NumericUpDown9.Enabled = False
            Me.ComboBox50.Enabled = False
            Label64.Enabled = True
            Label65.Enabled = True
            Me.NumericUpDown6.Enabled = True
            Me.NumericUpDown7.Enabled = True
            Me.NumericUpDown8.Enabled = True
            Me.NumericUpDown10.Enabled = True
            Me.NumericUpDown11.Enabled = True
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' This handler and the two that follow use the inverted test: their button being checked
    ''' enables the second group. RadioButton11 checked and RadioButton12 unchecked therefore give
    ''' the same layout.
    ''' </summary>
    Private Sub RadioButton12_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton12.CheckedChanged

        If linit = True Then Exit Sub

        linit = True

        If RadioButton12.Checked = False Then
            Label62.Enabled = True
            Label63.Enabled = True
            Me.NumericUpDown9.Enabled = True
            Me.ComboBox50.Enabled = True
            Label64.Enabled = False
            Label65.Enabled = False
            Me.NumericUpDown6.Enabled = False
            Me.NumericUpDown7.Enabled = False
            Me.NumericUpDown8.Enabled = False
            Me.NumericUpDown10.Enabled = False
            Me.NumericUpDown11.Enabled = False
        Else
            Label62.Enabled = False
            Label63.Enabled = False
            Me.NumericUpDown9.Enabled = False
            Me.ComboBox50.Enabled = False
            Label64.Enabled = True
            Label65.Enabled = True
            Me.NumericUpDown6.Enabled = True
            Me.NumericUpDown7.Enabled = True
            Me.NumericUpDown8.Enabled = True
            Me.NumericUpDown10.Enabled = True
            Me.NumericUpDown11.Enabled = True
        End If

        linit = False

    End Sub

    Private Sub RadioButton13_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton13.CheckedChanged

        If linit = True Then Exit Sub

        linit = True

        If RadioButton13.Checked = False Then
            Label62.Enabled = True
            Label63.Enabled = True
            Me.NumericUpDown9.Enabled = True
            Me.ComboBox50.Enabled = True
            Label64.Enabled = False
            Label65.Enabled = False
            Me.NumericUpDown6.Enabled = False
            Me.NumericUpDown7.Enabled = False
            Me.NumericUpDown8.Enabled = False
            Me.NumericUpDown10.Enabled = False
            Me.NumericUpDown11.Enabled = False
        Else
            Label62.Enabled = False
            Label63.Enabled = False
            Me.NumericUpDown9.Enabled = False
            Me.ComboBox50.Enabled = False
            Label64.Enabled = True
            Label65.Enabled = True
            Me.NumericUpDown6.Enabled = True
            Me.NumericUpDown7.Enabled = True
            Me.NumericUpDown8.Enabled = True
            Me.NumericUpDown10.Enabled = True
            Me.NumericUpDown11.Enabled = True
        End If

        linit = False

    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged

        If linit = True Then Exit Sub

        linit = True

        If RadioButton1.Checked = False Then
            Label62.Enabled = True
            Label63.Enabled = True
            Me.NumericUpDown9.Enabled = True
            Me.ComboBox50.Enabled = True
            Label64.Enabled = False
            Label65.Enabled = False
            Me.NumericUpDown6.Enabled = False
            Me.NumericUpDown7.Enabled = False
            Me.NumericUpDown8.Enabled = False
            Me.NumericUpDown10.Enabled = False
            Me.NumericUpDown11.Enabled = False
        Else
            Label62.Enabled = False
            Label63.Enabled = False
            Me.NumericUpDown9.Enabled = False
            Me.ComboBox50.Enabled = False
            Label64.Enabled = True
            Label65.Enabled = True
            Me.NumericUpDown6.Enabled = True
            Me.NumericUpDown7.Enabled = True
            Me.NumericUpDown8.Enabled = True
            Me.NumericUpDown10.Enabled = True
            Me.NumericUpDown11.Enabled = True
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' CheckBox92 also decides whether Timer_Check_Tick and ApriCOM write connection failures to
    ''' the monitor, so turning it off silences those messages as well as greying ListBox1.
    ''' </summary>
    Private Sub CheckBox92_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox92.CheckedChanged

        If linit = True Then Exit Sub

        linit = True

        If CheckBox92.Checked = True Then
            ListBox1.Enabled = True
            ListBox1.BackColor = System.Drawing.Color.White
        Else
            ListBox1.Enabled = False
            ListBox1.BackColor = System.Drawing.Color.LightGray
        End If

        linit = False

    End Sub

    ''' <summary>
    ''' The timer is switched off at the start of each tick, so a slow check or an open message box
    ''' cannot start another tick. Each branch re-arms it: 1000 ms for a normal retry, 3000 ms when
    ''' the channel could not be opened. The initial data request and the inactive-period handling
    ''' leave it off.
    ''' </summary>
    Private Sub Timer_Check_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_Check.Tick

        'svuoto il timer
        Me.Timer_Check.Enabled = False

        ' While a file is being printed no check is sent, and the tick simply retries one second
        ' later.
        If FileInStampa Then
            Me.Timer_Check.Interval = 1000
            Me.Timer_Check.Enabled = True
            Exit Sub
        End If

        ' Printer not yet connected: open the channel if needed, send a check with argument 1, and
        ' log inactive-period messages during startup.
        If Module1.StampanteConnessa = False Then

            If Module1.CommType = 1 Then

                If Me.COMattiva = False Then
                    Me.ApriCOM()
                End If

                If Me.COMattiva = True Then

                    Me.LOGattivoPIavvio = True
                    Me.RTinPeriodoInattivo = False
                    ' When this check leaves RTinPeriodoInattivo False, CheckRTperiodoinattivo is
                    ' called as a second test before the flag is read.
                    Call InviaCheckRS232(1)
                    If Not (Me.RTinPeriodoInattivo) Then
                        Call CheckRTperiodoinattivo()
                    End If

                    ' The flag is reset before acting on it. Unless ChiudiPIinAvvio is set, the
                    ' user chooses between leaving the inactive period (Yes) and closing the form
                    ' (No, the default button). Neither choice re-arms the timer here.
                    If Me.RTinPeriodoInattivo Then
                        Me.RTinPeriodoInattivo = False
                        If Not (Me.ChiudiPIinAvvio) Then

                            Dim risposta As MsgBoxResult = MsgBox("ATTENZIONE!! Stampante RT in stato di PERIODO INATTIVO! Premere il tasto SI se si vuole inviare alla stampante il comando di uscita dal PERIODO INATTIVO avviando la Chiusura Fiscale e la relativa trasmissione telematica, premere il tasto NO per uscire dall'applicazione per poi riavviarla con la stampante tornata in attività.", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")

                            If risposta = MsgBoxResult.Yes Then
                                Call ChiudiPeriodoInattivo()
                            Else
                                Me.Close()
                            End If
                        Else
                            Call ChiudiPeriodoInattivo()
                        End If
                    Else
                        Me.Timer_Check.Interval = 1000
                        Me.Timer_Check.Enabled = True
                    End If

                Else
                    ' The COM port did not open (ApriCOM leaves COMattiva False), so the next
                    ' attempt comes 3 s later.
                    Me.Timer_Check.Interval = 3000
                    Me.Timer_Check.Enabled = True
                End If
            Else

                ' The UDP path repeats the serial logic, with ApriUDP and ServizioUDPattivo in
                ' place of ApriCOM and COMattiva.
                If Module1.CommType = 2 Then

                    If Me.ServizioUDPattivo = False Then
                        Call ApriUDP()
                    End If

                    If Me.ServizioUDPattivo = True Then

                        Me.LOGattivoPIavvio = True
                        Me.RTinPeriodoInattivo = False
                        Call InviaCheckUDP(1)
                        If Not (Me.RTinPeriodoInattivo) Then
                            Call CheckRTperiodoinattivo()
                        End If

                        If Me.RTinPeriodoInattivo Then
                            Me.RTinPeriodoInattivo = False
                            If Not (Me.ChiudiPIinAvvio) Then
                                Dim risposta As MsgBoxResult = MsgBox("ATTENZIONE!! Stampante RT in stato di PERIODO INATTIVO! Premere il tasto SI se si vuole inviare alla stampante il comando di uscita dal PERIODO INATTIVO avviando la Chiusura Fiscale e la relativa trasmissione telematica, premere il tasto NO per uscire dall'applicazione per poi riavviarla con la stampante tornata in attività.", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")

                                If risposta = MsgBoxResult.Yes Then
                                    Call ChiudiPeriodoInattivo()
                                Else
                                    Me.Close()
                                End If
                            Else
                                Call ChiudiPeriodoInattivo()
                            End If
                        Else
                            Me.Timer_Check.Interval = 1000
                            Me.Timer_Check.Enabled = True
                        End If
                    Else
                        Me.Timer_Check.Interval = 3000
                        Me.Timer_Check.Enabled = True
                    End If

                Else
                    'TCP

                    If Not (Me.ServizioTCPattivo) Then

                        ' Any CommType other than 1 or 2 takes this path. A 1-second connect test
                        ' comes before ApriTCPIP, so an unreachable printer costs at most about a
                        ' second per tick.
                        Dim stampanteConnessaTCPasync As Boolean
                        stampanteConnessaTCPasync = False
                        stampanteConnessaTCPasync = CheckTCPasync()

                        If stampanteConnessaTCPasync Then
                            Call ApriTCPIP()
                        Else
                            If CheckBox92.Checked = True Then
                                Dim stampanteNonConnessa As Boolean
                                Dim ultimalinea As String
                                stampanteNonConnessa = False
                                If ListBox1.Items.Count > 0 Then
                                    ultimalinea = ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim
                                    If ultimalinea = "Stampante non connessa via TCPIP" Then
                                        stampanteNonConnessa = True
                                    End If
                                End If
                                ' The failure is written only when the list entry just read does
                                ' not already hold the same text, so the 3-second retries do not
                                ' keep adding the same line.
                                If Not (stampanteNonConnessa) Then
                                    'Operazione spostata qui per evitare di appesantire eccessivamente il LOG
                                    Call ScriviMonitor("Stampante non connessa via TCPIP")
                                End If
                            End If

                            Me.Timer_Check.Interval = 3000
                            Me.Timer_Check.Enabled = True

                            ' The timer has already been re-armed, so the jump only skips the
                            ' check block below.
                            GoTo Esci

                        End If

                    End If

                    If Me.ServizioTCPattivo = True Then
                        Me.LOGattivoPIavvio = True
                        Me.RTinPeriodoInattivo = False
                        ' CommType 3 uses the plain TCP check and 4 the DCR variant; any other
                        ' value sends no check but still goes through the inactive-period test.
                        If Module1.CommType = 3 Then
                            Call InviaCheckTCP(1)
                        Else
                            If Module1.CommType = 4 Then
                                Call InviaCheckTCP_DCR(1)
                            End If
                        End If
                        If Not (Me.RTinPeriodoInattivo) Then
                            Call CheckRTperiodoinattivo()
                        End If

                        If Me.RTinPeriodoInattivo Then
                            Me.RTinPeriodoInattivo = False
                            If Not (Me.ChiudiPIinAvvio) Then
                                Dim risposta As MsgBoxResult = MsgBox("ATTENZIONE!! Stampante RT in stato di PERIODO INATTIVO! Premere il tasto SI se si vuole inviare alla stampante il comando di uscita dal PERIODO INATTIVO avviando la Chiusura Fiscale e la relativa trasmissione telematica, premere il tasto NO per uscire dall'applicazione per poi riavviarla con la stampante tornata in attività.", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")

                                If risposta = MsgBoxResult.Yes Then
                                    Call ChiudiPeriodoInattivo()
                                Else
                                    Me.Close()
                                End If
                            Else
                                Call ChiudiPeriodoInattivo()
                            End If
                        Else
                            Me.Timer_Check.Interval = 1000
                            Me.Timer_Check.Enabled = True
                        End If
                    End If
                End If
            End If

        Else

            If FileInStampa Then
                Me.Timer_Check.Interval = 1000
                Me.Timer_Check.Enabled = True
                Exit Sub
            End If

            ' First tick after connection: while the initial data has not been requested and
            ' StatoNonOK is False, only that request is sent, for the current CommType. The tick
            ' then exits without re-arming the timer.
            If Me.RichiestaDatiIniziali = False And Me.StatoNonOK = False Then
                Me.RichiestaDatiInCorso = True
                If Module1.CommType = 1 Then
                    Call InviaRichiestaRS232()
                Else
                    If Module1.CommType = 2 Then
                        Call InviaRichiestaUDP()
                    Else
                        If Module1.CommType = 3 Then
                            Call InviaRichiestaTCP()
                        Else
                            If Module1.CommType = 4 Then
                                Call InviaRichiestaTCP_DCR()
                            End If
                        End If
                    End If
                End If
                GoTo Esci
            End If

            ' Normal polling sends checks with argument 2 and LOGattivoPIavvio False. Both
            ' outcomes re-enable the timer without setting Interval, so it keeps whichever value,
            ' 1000 or 3000, was last assigned.
            If Module1.CommType = 1 Then
                'RS232
                If Me.COMattiva = False Then
                    Me.ApriCOM()
                End If

                If Me.COMattiva = True Then
                    Me.LOGattivoPIavvio = False
                    Call InviaCheckRS232(2)
                    If Not (Me.RTinPeriodoInattivo) Then
                        Call CheckRTperiodoinattivo()
                    End If
                    If Me.RTinPeriodoInattivo Then
                        Me.RTinPeriodoInattivo = False
                        Me.Timer_Check.Enabled = True
                    Else
                        Me.Timer_Check.Enabled = True
                    End If
                Else
                    Me.Timer_Check.Interval = 3000
                    Me.Timer_Check.Enabled = True
                End If
            Else
                If Module1.CommType = 2 Then

                    If Me.ServizioUDPattivo = False Then
                        Call ApriUDP()
                    End If

                    If Me.ServizioUDPattivo = True Then
                        Me.LOGattivoPIavvio = False
                        Call InviaCheckUDP(2)
                        If Not (Me.RTinPeriodoInattivo) Then
                            Call CheckRTperiodoinattivo()
                        End If
                        If Me.RTinPeriodoInattivo Then
                            Me.RTinPeriodoInattivo = False
                            Me.Timer_Check.Enabled = True
                        Else
                            Me.Timer_Check.Enabled = True
                        End If
                    Else
                        Me.Timer_Check.Interval = 3000
                        Me.Timer_Check.Enabled = True
                    End If

                Else

                    ' Once connected, TCP is reopened directly with ApriTCPIP, without the
                    ' CheckTCPasync test used before connection.
                    If Me.ServizioTCPattivo = False Then
                        Call ApriTCPIP()
                    End If

                    If Me.ServizioTCPattivo = True Then
                        Me.LOGattivoPIavvio = False
                        If Module1.CommType = 3 Then
                            Call InviaCheckTCP(2)
                        Else
                            If Module1.CommType = 4 Then
                                Call InviaCheckTCP_DCR(2)
                            End If
                        End If
                        If Me.RTinPeriodoInattivo = False Then
                            Call CheckRTperiodoinattivo()
                        End If
                        If Me.RTinPeriodoInattivo Then
                            Me.RTinPeriodoInattivo = False
                            Me.Timer_Check.Enabled = True
                        Else
                            Me.Timer_Check.Enabled = True
                        End If
                    Else
                        Me.Timer_Check.Interval = 3000
                        Me.Timer_Check.Enabled = True
                    End If

                End If

            End If
        End If

Esci:

    End Sub

    ''' <summary>
    ''' Tests whether a TCP connection to IPprint on PortaUDP can be made within one second. It
    ''' returns client.Connected at that moment, and False on any exception such as an unresolvable
    ''' address.
    ''' </summary>
    Private Function CheckTCPasync() As Boolean

        Dim rValue As Boolean
        Dim client As System.Net.Sockets.TcpClient
        rValue = True
        Try
            client = New System.Net.Sockets.TcpClient()
            Dim result As IAsyncResult = client.BeginConnect(Module1.IPprint, Module1.PortaUDP, Nothing, Nothing)
            ' The result of WaitOne is not used; the answer comes from Connected, so a connection
            ' that completes just after the second counts as not connected.
            result.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(1))
            rValue = client.Connected
            client.Close()
        Catch ex As Exception
            rValue = False
        End Try

        Return rValue

    End Function

    Private Sub StampanteOff()

        Module1.StampanteConnessa = False

        ' Image.FromFile keeps the icon file open until the image is disposed. The old image is
        ' disposed only after the new one is assigned, so the PictureBox never shows a disposed
        ' image.
        Dim imgdaFile As System.Drawing.Image = System.Drawing.Image.FromFile(Module1.AppPath + "/ICONE/tondo_rosso-003.png")
        ToolTip1.SetToolTip(Me.PictureBox9, "STAMPANTE NON IN LINEA")
        Dim vecchiaImg As System.Drawing.Image = Me.PictureBox9.Image
        Me.PictureBox9.Image = imgdaFile
        If vecchiaImg IsNot Nothing Then vecchiaImg.Dispose()

        ' ImportaAttivo is cleared before waiting, so StampanteOn can start Importa again later.
        ' The wait pumps messages for the same reason as in Close_Worker.
        If Module1.ImportaAttivo = True Then
            Module1.ImportaAttivo = False
            Module1.lChiudiImporta = True

            If Me.Importa.IsBusy = True Then
                Do Until Me.Importa.IsBusy = False
                    My.Application.DoEvents()
                    Module1.lChiudiImporta = True
                    Me.Importa.CancelAsync()
                    System.Threading.Thread.Sleep(20)
                Loop
            End If

            ' FileInStampa is reset only when an import was active, which lets Timer_Check_Tick
            ' resume its checks.
            FileInStampa = False

        End If

    End Sub

    Private Sub StampanteOn()

        Module1.StampanteConnessa = True

        Dim imgdaFile As System.Drawing.Image = System.Drawing.Image.FromFile(Module1.AppPath + "/ICONE/tondo_verde-003.png")
        ToolTip1.SetToolTip(Me.PictureBox9, "STAMPANTE IN LINEA")
        Dim vecchiaImg As System.Drawing.Image = Me.PictureBox9.Image
        Me.PictureBox9.Image = imgdaFile
        If vecchiaImg IsNot Nothing Then vecchiaImg.Dispose()

        ' Importa starts only when ModoServer is not 3, StatoServer is 1 and no import is flagged
        ' as running. Otherwise only the indicator changes.
        If ModoServer <> 3 And StatoServer = 1 And Module1.ImportaAttivo = False Then
            Module1.lChiudiImporta = False
            Module1.Importabusy = False
            Module1.ImportaAttivo = True
            FileInStampa = False
            Me.Importa.WorkerReportsProgress = True
            Me.Importa.WorkerSupportsCancellation = True
            Me.Importa.RunWorkerAsync()
        End If

    End Sub

    Private Sub ApriCOM()

        Dim msg As System.Exception
        Dim primavoltaNoCOM As Boolean

        COMattiva = False

        ' A port number of 0 shows a message and leaves COMattiva False. Called from
        ' Timer_Check_Tick, this message comes back on each 3-second retry.
        If Module1.PortaCOM = 0 Then
            MsgBox("ATTENZIONE!! Porta COM non impostata! Impostare la porta COM.", MsgBoxStyle.Critical, "Avviso")
            Exit Sub
        End If

        With SerialPort1

            Try
                Me.Cursor = Cursors.WaitCursor
                ' The port is closed before it is reconfigured, since the name and some other
                ' settings cannot be changed on an open port.
                If .IsOpen = True Then .Close()
                ' The name and speed come from the module settings: PortaCOM 3 and PortaSpeed 9600
                ' give "COM3" at 9600 baud, with 8 data bits, no parity, one stop bit and no
                ' handshake.
                .PortName = "COM" + Module1.PortaCOM.ToString.Trim
                .BaudRate = CInt(Module1.PortaSpeed.ToString.Trim)
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                SerialPort1.Handshake = Handshake.None
                SerialPort1.ReadTimeout = 500
                SerialPort1.WriteTimeout = 500
                ' A threshold of 1 raises DataReceived as soon as a single byte arrives, and the
                ' 500 ms timeouts bound each blocking read or write.
                .ReceivedBytesThreshold = 1
                .Open()
                Me.Cursor = Cursors.Default
                COMattiva = True
            Catch msg
                ' Any failure to open (a port that is missing or busy, or a speed CInt cannot
                ' convert) ends here. The failure is logged only if it differs from the entry just
                ' checked, so repeated retries log it once.
                Me.Cursor = Cursors.Default
                If CheckBox92.Checked = True Then
                    primavoltaNoCOM = False
                    Dim ultimalinea As String
                    If ListBox1.Items.Count > 0 Then
                        ultimalinea = ListBox4.Items.Item(ListBox1.Items.Count - 1).ToString.Trim
                        If ultimalinea = "Impossibile aprire la Porta COM " + Module1.PortaCOM.ToString.Trim Then
                            primavoltaNoCOM = True
                        End If
                    End If
                    If primavoltaNoCOM = False Then
                        Call ScriviMonitor("Impossibile aprire la Porta COM " + Module1.PortaCOM.ToString.Trim)
                    End If
                End If
                COMattiva = False
            End Try

        End With

        Exit Sub

    End Sub

End Class
