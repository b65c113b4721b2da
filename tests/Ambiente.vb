' Ambiente dei test: un solo thread per le finestre, la stampante sostitutiva (stubs/StampanteRT),
' il file bravoRix.ini scritto accanto all'exe e le risposte automatiche ai MsgBox.
Imports System.Threading
Imports System.Reflection

Public Module Ambiente

    Public ReadOnly Porta As Integer = CInt(If(Environment.GetEnvironmentVariable("TEST_PORTA"), "9201"))

    ''' <summary>Testi dei MsgBox comparsi, nell'ordine.</summary>
    Public ReadOnly Messaggi As New List(Of String)
    ''' <summary>Risposta data ai MsgBox con Sì/No.</summary>
    Public Risposta As MsgBoxResult = MsgBoxResult.Yes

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
    End Sub

    ''' <summary>Chiude i MsgBox aperti annotandone il testo, come farebbe l'utente.</summary>
    Private Sub RispondiMsgBox(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType.Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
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

End Module
