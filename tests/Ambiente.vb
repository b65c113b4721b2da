' Ambiente dei test: un solo thread per le finestre, la stampante sostitutiva (stubs/StampanteRT),
' il file bravoRix.ini scritto accanto all'exe e le risposte automatiche ai MsgBox.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Reflection

Public Module Ambiente

    Public ReadOnly Porta As Integer = CInt(If(Environment.GetEnvironmentVariable("TEST_PORTA"), "9201"))

    ''' <summary>Testi dei MsgBox comparsi, nell'ordine.</summary>
    Public ReadOnly Messaggi As New List(Of String)
    ''' <summary>Risposta data ai MsgBox con Sì/No.</summary>
    Public Risposta As MsgBoxResult = MsgBoxResult.Yes
    ''' <summary>Secondi per cui il prossimo MsgBox resta aperto, come un utente che tarda a rispondere.</summary>
    Public Tarda As Integer
    Private apertoDa As DateTime

    Public ReadOnly Cartella As String = Path.GetDirectoryName(GetType(Ambiente).Assembly.Location)
    Public ReadOnly Radice As String = Path.GetFullPath(Path.Combine(Cartella, "..", "..", "..", ".."))

    Private uiForm As Form
    Private stampante As Process
    Private fwStampante As String = ""
    Private ReadOnly blocco As New Object

    ''' <summary>Esegue l'azione sul thread delle finestre e ne rilancia l'eccezione.</summary>
    Public Sub Esegui(azione As Action)
        SyncLock blocco
            If uiForm Is Nothing Then AvviaThreadFinestre()
        End SyncLock
        Dim errore As Exception = Nothing
        uiForm.Invoke(New Action(Sub()
                                     Try
                                         azione()
                                     Catch ex As Exception
                                         errore = ex
                                     End Try
                                 End Sub))
        If errore IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(errore).Throw()
    End Sub

    Private Sub AvviaThreadFinestre()
        Dim pronto As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Dim f As New Form With {.ShowInTaskbar = False}
                                Dim h = f.Handle
                                Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                AddHandler timer.Tick, AddressOf RispondiMsgBox
                                timer.Start()
                                uiForm = f
                                pronto.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        pronto.WaitOne()
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf FermaFinestre
    End Sub

    ''' <summary>
    ''' A fine test, prima che Mono scarichi il dominio e ne interrompa i thread, ferma il thread delle finestre in
    ''' un'attesa: interrotto mentre disegnava (dentro GDI+), lo scaricamento restava fermo e i risultati non si scrivevano.
    ''' </summary>
    Private Sub FermaFinestre(sender As Object, e As EventArgs)
        Dim fermo As New ManualResetEvent(False)
        uiForm.BeginInvoke(New Action(Sub()
                                          fermo.Set()
                                          Thread.Sleep(Timeout.Infinite)
                                      End Sub))
        fermo.WaitOne(5000)
    End Sub

    ''' <summary>Chiude i MsgBox aperti annotandone il testo, come farebbe l'utente.</summary>
    Private Sub RispondiMsgBox(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType.Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
            If Tarda > 0 Then
                If apertoDa = Nothing Then apertoDa = DateTime.Now
                If (DateTime.Now - apertoDa).TotalSeconds < Tarda Then Continue For
                Tarda = 0 : apertoDa = Nothing
            End If
            Dim tipo = f.GetType
            Dim testo = CStr(tipo.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
            Dim pulsanti = CType(tipo.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), MessageBoxButtons)
            Messaggi.Add(testo)
            Select Case pulsanti
                Case MessageBoxButtons.YesNo, MessageBoxButtons.YesNoCancel
                    f.DialogResult = If(Risposta = MsgBoxResult.Yes, DialogResult.Yes, DialogResult.No)
                Case MessageBoxButtons.OKCancel
                    f.DialogResult = If(Risposta = MsgBoxResult.Yes, DialogResult.OK, DialogResult.Cancel)
                Case MessageBoxButtons.RetryCancel
                    f.DialogResult = DialogResult.Cancel
                Case MessageBoxButtons.AbortRetryIgnore
                    f.DialogResult = DialogResult.Ignore
                Case Else
                    f.DialogResult = DialogResult.OK
            End Select
        Next
    End Sub

    ''' <summary>Lascia girare i messaggi finché la condizione è vera o il tempo è scaduto.</summary>
    Public Function Attendi(condizione As Func(Of Boolean), Optional secondi As Integer = 20) As Boolean
        Dim fine = DateTime.Now.AddSeconds(secondi)
        Do
            Application.DoEvents()
            If condizione() Then Return True
            Thread.Sleep(20)
        Loop While DateTime.Now < fine
        Return condizione()
    End Function

    ''' <summary>Avvia (o riavvia con un altro firmware) la stampante sostitutiva.</summary>
    Public Sub AvviaStampante(Optional fw As String = "new")
        If stampante IsNot Nothing AndAlso Not stampante.HasExited AndAlso fw = fwStampante Then Return
        FermaStampante()
        Dim exe = Path.Combine(Radice, "stubs", "StampanteRT", "bin", "Debug", "net48", "StampanteRT.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ --porta " & Porta & " --fw " & fw) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        stampante = Process.Start(psi)
        AddHandler stampante.OutputDataReceived, Sub(s, a) Return
        AddHandler stampante.ErrorDataReceived, Sub(s, a) Return
        stampante.BeginOutputReadLine()
        stampante.BeginErrorReadLine()
        If fwStampante = "" Then AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, a) FermaStampante()
        fwStampante = fw
        Thread.Sleep(1500)
    End Sub

    Public Sub FermaStampante()
        If stampante IsNot Nothing AndAlso Not stampante.HasExited Then stampante.Kill() : stampante.WaitForExit()
        stampante = Nothing
    End Sub

    ''' <summary>Scrive bravoRix.ini accanto all'exe dal modello di stubs/, per il collegamento scelto.</summary>
    Public Sub ScriviIni(Optional commType As Integer = 3)
        Dim ip = If(commType = 2, "127.0.0.2", "127.0.0.1")
        Dim testo = File.ReadAllText(Path.Combine(Radice, "stubs", "bravoRix.ini"))
        testo = testo.Replace("@APP@", Cartella).Replace("@COMM@", commType.ToString).Replace("@IP@", ip).Replace("@PORTA@", Porta.ToString)
        File.WriteAllText(Path.Combine(Cartella, "bravoRix.ini"), testo)
        Directory.CreateDirectory(Path.Combine(Cartella, "Cartella_Stampa"))
        Directory.CreateDirectory(Path.Combine(Cartella, "Cartella_LOG"))
    End Sub

    ''' <summary>
    ''' Main rilegge la stampante come all'avvio (così vede un altro firmware senza riavviarsi), in due tempi: FermaMain,
    ''' prima che la sostitutiva riparta, chiude servizi e collegamento e spegne i tasti; RileggiStampante, quando la
    ''' sostitutiva risponde, fa ripartire la richiesta dei dati iniziali, alla quale AttivaTasti riaccende i tasti
    ''' secondo il firmware letto (Button215 solo col nuovo). Sul thread delle finestre.
    ''' </summary>
    Public Sub FermaMain()
        Const nascosto = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(Global.telreRio.Main).GetMethod("Close_Worker", nascosto).Invoke(Global.telreRio.My.MyProject.Forms.Main, Nothing)
        GetType(Global.telreRio.Main).GetMethod("DisattivaTastiMain", nascosto).Invoke(Global.telreRio.My.MyProject.Forms.Main, Nothing)
    End Sub

    Public Sub RileggiStampante()
        GetType(Global.telreRio.Main).GetField("RichiestaDatiIniziali", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Global.telreRio.My.MyProject.Forms.Main, False)
        Global.telreRio.My.MyProject.Forms.Main.Timer_Check.Enabled = True
    End Sub

    ''' <summary>Preme un controllo (PictureBox compresi) come un clic dell'utente.</summary>
    Public Sub Clic(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Risponde alla finestra di salvataggio (modale) col nome dato, come l'utente.</summary>
    Public Sub Salva(dlg As FileDialog, nome As String)
        If File.Exists(nome) Then File.Delete(nome)
        Dim t As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim f = CType(GetType(CommonDialog).GetField("form", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), Form)
                               If f Is Nothing OrElse Not f.Visible Then Return
                               t.Stop()
                               CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), ComboBox).Text = nome
                               CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), Button).PerformClick()
                           End Sub
        t.Start()
    End Sub

    ' Il tramite: una porta davanti alla stampante sostitutiva che annota i comandi e può sostituirne le risposte,
    ' come una stampante guasta. Le finestre vi si collegano con PortaUDP = PortaTramite().

    ''' <summary>Comandi giunti al tramite, nell'ordine.</summary>
    Public ReadOnly Comandi As New List(Of String)
    ''' <summary>Risposte sostituite dal tramite: comando (inizio, senza la "/" iniziale) -> risposta.</summary>
    Public ReadOnly Guasti As New Dictionary(Of String, String)
    ''' <summary>Chiavi di Guasti che valgono per un solo comando, come una stampante che si riprende.</summary>
    Public ReadOnly GuastiUnaVolta As New List(Of String)
    Private tramite As TcpListener

    Public Function PortaTramite() As Integer
        If tramite Is Nothing Then
            tramite = New TcpListener(IPAddress.Loopback, 0)
            tramite.Start()
            Call New Thread(Sub()
                                Do
                                    Dim c = tramite.AcceptTcpClient()
                                    Call New Thread(Sub() Inoltra(c)) With {.IsBackground = True}.Start()
                                Loop
                            End Sub) With {.IsBackground = True}.Start()
        End If
        Return CType(tramite.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Inoltra(c As TcpClient)
        Try
            Using s As New TcpClient("127.0.0.1", Porta)
                Dim a = c.GetStream(), b = s.GetStream(), buf(8191) As Byte
                Do
                    Dim n = a.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    Dim cmd = Text.Encoding.UTF8.GetString(buf, 0, n), g As String
                    SyncLock Comandi
                        Comandi.Add(cmd)
                        Dim k = Guasti.Keys.FirstOrDefault(Function(x) cmd.TrimStart("/"c).StartsWith(x))
                        g = If(k Is Nothing, Nothing, Guasti(k))
                        If k IsNot Nothing AndAlso GuastiUnaVolta.Remove(k) Then Guasti.Remove(k)
                    End SyncLock
                    If g Is Nothing Then
                        b.Write(buf, 0, n)
                        n = b.Read(buf, 0, buf.Length)
                    Else
                        n = Text.Encoding.UTF8.GetBytes(g, 0, g.Length, buf, 0)
                    End If
                    a.Write(buf, 0, n)
                Loop
            End Using
        Catch ex As Exception
        End Try
        c.Close()
    End Sub

End Module
