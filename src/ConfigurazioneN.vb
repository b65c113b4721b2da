''' <summary>
''' Configurazione for new firmware: only the VAT table and the end of the department command differ.
''' </summary>
Public Class ConfigurazioneN

    ''' <summary>
    ''' New firmware: e/ returns twelve rates followed by their twelve nature codes; code 6 is VI and
    ''' any other n is N(n+1), as Main.13 reads them.
    ''' </summary>
    Protected Overrides Sub MostraAliquote(ByVal Dati() As String)
        Dim Natura As String
        For i As Integer = 0 To 11
            Natura = Dati(i + 12).Trim
            If Natura = "6" Then
                Natura = "VI"
            ElseIf Natura.Length > 0 Then
                Natura = "N" & (Convert.ToInt16(Natura) + 1).ToString.Trim
            End If
            ListBox1.Items.Add((i + 1).ToString & ") " & Dati(i) & " % " & Natura)
        Next
    End Sub

    ''' <summary>
    ''' New firmware expects one more "/" after the department fields (Tecnico.6).
    ''' </summary>
    Protected Overrides Function FineComandoReparto() As String
        Return "/"
    End Function

End Class
