Public Class ConfiguraMail

    ''' <summary>
    ''' Shows the values of Mail_parametri.ini, one "key:value" per line as LoadMail (Main.39) reads
    ''' them. A missing file leaves the fields empty.
    ''' </summary>
    Private Sub ConfiguraMail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FILE_NAME As String = IO.Path.Combine(AppPath, "Mail_parametri.ini")
        Dim Ind As Integer

        Me.Text = "telreRio versione " & AppVersion & " - Configura Provider Mail"

        If IO.File.Exists(FILE_NAME) = False Then Exit Sub
        Try
            For Each Riga As String In IO.File.ReadAllLines(FILE_NAME)
                ' LoadMail drops every space, so the values are shown the same way.
                Riga = Riga.Replace(" ", "")
                Ind = Riga.IndexOf(":")
                If Ind > -1 Then
                    Select Case Riga.Substring(0, Ind)
                        Case "mittente"
                            TextBox1.Text = Riga.Substring(Ind + 1)
                        Case "username"
                            TextBox2.Text = Riga.Substring(Ind + 1)
                        Case "password"
                            TextBox3.Text = Riga.Substring(Ind + 1)
                        Case "smtp"
                            TextBox4.Text = Riga.Substring(Ind + 1)
                        Case "porta"
                            NumericUpDown1.Value = Convert.ToInt32(Riga.Substring(Ind + 1))
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes all five keys, each line ended by CRLF, because LoadMail discards the whole file when
    ''' one key is missing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Try
            Using SW As New IO.StreamWriter(IO.Path.Combine(AppPath, "Mail_parametri.ini"), False)
                SW.Write("mittente: " & TextBox1.Text.Trim & vbCrLf)
                SW.Write("username: " & TextBox2.Text.Trim & vbCrLf)
                SW.Write("password: " & TextBox3.Text.Trim & vbCrLf)
                SW.Write("smtp: " & TextBox4.Text.Trim & vbCrLf)
                SW.Write("porta: " & NumericUpDown1.Value.ToString & vbCrLf)
            End Using
        Catch ex As Exception
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Salvataggio dei parametri Mail non riuscito! Si prega riprovare...", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End Try
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("Parametri Mail salvati correttamente!", MsgBoxStyle.Information, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' Main hid itself before opening this window.
    ''' </summary>
    Private Sub ConfiguraMail_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Main.Show()
    End Sub

End Class
