' Two buttons step ItemScontrino down or up by one, each refusing to pass its bound of 1 or 19,
' and call SettaObjScontrino after every change.
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    Dim ItemScontrino As Integer

    Private Sub Button20_Click(sender As System.Object, e As System.EventArgs) Handles Button20.Click
        ' A click while the index is 1 changes nothing.
        If ItemScontrino = 1 Then

        Else
            ItemScontrino = ItemScontrino - 1
            Call SettaObjScontrino()
        End If
    End Sub

    Private Sub Button19_Click(sender As System.Object, e As System.EventArgs) Handles Button19.Click
        ' A click while the index is 19 changes nothing.
        If ItemScontrino = 19 Then

        Else
            ItemScontrino = ItemScontrino + 1
            Call SettaObjScontrino()
        End If

    End Sub

End Class
