' Il programma avviato come lo avvia l'utente (un processo, con bravoRix.ini accanto all'exe) contro la
' stampante sostitutiva, una volta per collegamento: si collega e stampa un file messo nella cartella servita.
Imports System.Threading

''' <summary>
''' Runs the built program as its own mono process against the printer stub, once per connection
''' type, and checks that a file dropped in Cartella_Stampa gets printed with an OK response. Each
''' case builds a fresh folder holding copies of the binaries, icons and audio, plus a bravoRix.ini
''' filled in from the stubs template. It then starts the stub, pauses, starts the program and polls
''' for the response. Both processes are killed in the Finally, whatever the outcome.
''' </summary>
Public Class StampanteTests

    <Theory>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(2)>
    Public Sub Il_programma_si_collega_e_stampa_un_file(commType As Integer)
        ' Each connection type gets its own port, base + 10 + type: type 3 uses base + 13 and type
        ' 2 uses base + 12.
        Dim porta = Ambiente.Porta + 10 + commType
        Dim dir = Path.Combine(Cartella, "Avvio" & commType)
        ' Deleting the folder first means a response left by an earlier run cannot satisfy the
        ' wait below.
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(Cartella).Where(Function(x) x.EndsWith(".exe") OrElse x.EndsWith(".dll") OrElse x.EndsWith(".config"))
            ' Test runner assemblies are left out of the copy.
            If Not Path.GetFileName(f).StartsWith("xunit") Then File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        For Each sotto In {"ICONE", "audio"}
            Directory.CreateDirectory(Path.Combine(dir, sotto))
            For Each f In Directory.GetFiles(Path.Combine(Cartella, sotto))
                File.Copy(f, Path.Combine(dir, sotto, Path.GetFileName(f)))
            Next
        Next
        Dim ip = If(commType = 2, "127.0.0.2", "127.0.0.1")
        File.WriteAllText(Path.Combine(dir, "bravoRix.ini"), File.ReadAllText(Path.Combine(Radice, "stubs", "bravoRix.ini")) _
            .Replace("@APP@", dir).Replace("@COMM@", commType.ToString).Replace("@IP@", ip).Replace("@PORTA@", porta.ToString))
        Directory.CreateDirectory(Path.Combine(dir, "Cartella_Stampa"))
        Directory.CreateDirectory(Path.Combine(dir, "Cartella_LOG"))
        File.WriteAllText(Path.Combine(dir, "Cartella_Stampa", "prova.txt"), "3/S/ACQUA//1/1.50/1////0/" & vbCrLf & "5/1/0////PC//" & vbCrLf)

        Dim exe = Path.Combine(Radice, "stubs", "StampanteRT", "bin", "Debug", "net48", "StampanteRT.exe")
        Dim stampante = Avvia("mono", """" & exe & """ --porta " & porta, dir)
        ' Gives the printer stub time to start listening before the program tries to connect.
        Thread.Sleep(1500)
        Dim programma = Avvia("mono", """" & Path.Combine(dir, "telreRio.exe") & """", dir)
        Try
            Dim risposta = Path.Combine(dir, "Cartella_LOG", "Response_prova.xml")
            Dim fine = DateTime.Now.AddSeconds(240)
            ' AndAlso binds tighter than OrElse, so the loop ends when the response exists and
            ' prova.apes is gone, or when the 240 second deadline alone has passed.
            Do Until File.Exists(risposta) AndAlso Not File.Exists(Path.Combine(dir, "Cartella_Stampa", "prova.apes")) OrElse DateTime.Now > fine
                Thread.Sleep(500)
            Loop
            ' One more second lets the program finish its writes before the response and
            ' Scontrino.OK are checked.
            Thread.Sleep(1000)
            Assert.True(File.Exists(risposta), "nessuna risposta al file stampato")
            Dim xml = File.ReadAllText(risposta)
            Assert.Contains("<ESITO>OK</ESITO>", xml.Replace(" ", "").ToUpper)
            Assert.True(File.Exists(Path.Combine(dir, "Cartella_LOG", "Scontrino.OK")))
        Finally
            For Each p In {programma, stampante}
                If Not p.HasExited Then p.Kill()
            Next
        End Try
    End Sub

    Private Function Avvia(comando As String, argomenti As String, dir As String) As Process
        Dim psi As New ProcessStartInfo(comando, argomenti) With {.UseShellExecute = False, .WorkingDirectory = dir,
            .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        ' MONO_IOMAP=all makes mono resolve paths ignoring case and backslashes, as the program's
        ' Windows-style paths need.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p = Process.Start(psi)
        ' Reading both redirected streams asynchronously keeps the child process from blocking on
        ' a full pipe.
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

End Class
