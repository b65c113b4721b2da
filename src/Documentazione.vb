Public Class Documentazione

    ''' <summary>
    ''' Mostra la pagina di documentazione della finestra che ha aperto questa, indicata da DocuSele
    ''' (1 Main, 3 Tecnico, 6 UsoComeECR, 7 DFGE, 8 TXtelematiche, 9 TXlotteria_G100): il testo
    ''' DOC\&lt;finestra&gt;.txt accanto al programma. Ogni finestra ha una sola pagina (SeleDocumento = 1).
    ''' </summary>
    Private Sub Documentazione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim NomeDoc As String = ""

        Select Case DocuSele
            Case 1
                NomeDoc = "Main"
            Case 3
                NomeDoc = "Tecnico"
            Case 6
                NomeDoc = "UsoComeECR"
            Case 7
                NomeDoc = "DFGE"
            Case 8
                NomeDoc = "TXtelematiche"
            Case 9
                NomeDoc = "TXlotteria_G100"
        End Select

        Me.Text = "telreRio versione " & AppVersion & " - Documentazione"

        Try
            TextBox1.Text = IO.File.ReadAllText(AppPath & "\DOC\" & NomeDoc & ".txt")
        Catch ex As Exception
            TextBox1.Text = "ATTENZIONE!! Documentazione non disponibile."
        End Try
        TextBox1.Select(0, 0)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' Mostra di nuovo la finestra che aveva aperto la documentazione e che si era nascosta.
    ''' </summary>
    Private Sub Documentazione_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Select Case DocuSele
            Case 1
                Main.Show()
            Case 3
                Tecnico.Show()
            Case 6
                UsoComeECR.Show()
            Case 7
                DFGE.Show()
            Case 8
                TXtelematiche.Show()
            Case 9
                TXlotteria_G100.Show()
        End Select
    End Sub

End Class
