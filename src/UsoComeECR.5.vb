' Turns clicks on picture boxes and buttons into fixed command strings and sends each one through
' InviaTasto, which picks one of three send routines by CommType and uses LockKey to drop clicks
' while a send is running. Many buttons choose their string from Modello by a case-insensitive
' substring test: HELIOS or EDOPLUS first, then HYDRA, then AURA. Text boxes are checked on every
' change, either as digits only (CheckNum) or as digits with one comma (CheckNum1). Both checks
' report through the shared lRitorno field, which each caller reads right after the call, and a
' rejected box is emptied. Pressing Enter moves focus along a fixed chain of boxes that ends on
' Button19.
Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' When True, every TextChanged handler below returns before validating, so text written into
    ''' the boxes while it is set is never checked or cleared.
    ''' </summary>
    Dim linit As Boolean
    ''' <summary>
    ''' Result slot shared by CheckNum and CheckNum1: each resets it to False and sets it True on
    ''' rejection, and the TextChanged handler reads it on the very next line. Because it is a field
    ''' rather than a return value, any other validation run between those two points would
    ''' overwrite it.
    ''' </summary>
    Dim lRitorno As Boolean

    ''' <summary>
    ''' Of these boxes, 4, 5 and 9 to 13 are checked by CheckNum (digits only) and 7, 8 and 14 to 16
    ''' by CheckNum1 (digits and one comma); Enter walks through them in a fixed order defined by
    ''' the KeyPress handlers at the end.
    ''' </summary>
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Each PictureBox handler sends one fixed string whatever Modello holds. Every string has the
    ''' shape ')/' number '/', and this first group of eight adds a second field '1/', for example
    ''' ')/9/1/'. The mapping from control to number exists only in these literals, so editing one
    ''' changes only that control.
    ''' </summary>
    Private Sub PictureBox23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox23.Click
        InviaTasto(")/9/1/")
    End Sub


    Private Sub PictureBox24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox24.Click
        InviaTasto(")/25/1/")
    End Sub


    Private Sub PictureBox25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox25.Click
        InviaTasto(")/26/1/")
    End Sub

    Private Sub PictureBox26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox26.Click
        InviaTasto(")/27/1/")
    End Sub

    Private Sub PictureBox27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox27.Click
        InviaTasto(")/28/1/")
    End Sub

    Private Sub PictureBox28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox28.Click
        InviaTasto(")/6/1/")
    End Sub

    Private Sub PictureBox29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox29.Click
        InviaTasto(")/8/1/")
    End Sub

    Private Sub PictureBox30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox30.Click
        InviaTasto(")/30/1/")
    End Sub

    Private Sub PictureBox48_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox48.Click
        ' From here the PictureBox strings carry a single numeric field, so ')/8/' here and
        ' ')/8/1/' from PictureBox29 are different strings even though both use the number 8.
        InviaTasto(")/15/")
    End Sub

    Private Sub PictureBox49_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox49.Click
        InviaTasto(")/8/")
    End Sub

    Private Sub PictureBox50_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox50.Click
        InviaTasto(")/12/")
    End Sub

    Private Sub PictureBox51_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox51.Click
        InviaTasto(")/9/")
    End Sub

    Private Sub PictureBox52_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox52.Click
        InviaTasto(")/13/")
    End Sub

    Private Sub PictureBox53_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox53.Click
        InviaTasto(")/10/")
    End Sub

    Private Sub PictureBox54_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox54.Click
        InviaTasto(")/6/")
    End Sub

    Private Sub PictureBox55_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox55.Click
        InviaTasto(")/7/")
    End Sub

    Private Sub PictureBox56_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox56.Click
        InviaTasto(")/78/")
    End Sub

    Private Sub PictureBox57_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox57.Click
        InviaTasto(")/72/")
    End Sub

    Private Sub PictureBox58_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox58.Click
        InviaTasto(")/76/")
    End Sub

    Private Sub PictureBox59_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox59.Click
        InviaTasto(")/73/")
    End Sub

    Private Sub PictureBox60_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox60.Click
        InviaTasto(")/77/")
    End Sub

    Private Sub PictureBox61_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox61.Click
        InviaTasto(")/74/")
    End Sub

    Private Sub PictureBox62_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox62.Click
        InviaTasto(")/70/")
    End Sub

    Private Sub PictureBox63_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox63.Click
        InviaTasto(")/71/")
    End Sub

    Private Sub PictureBox64_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox64.Click
        InviaTasto(")/110/")
    End Sub

    Private Sub PictureBox65_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox65.Click
        InviaTasto(")/104/")
    End Sub

    Private Sub PictureBox66_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox66.Click
        InviaTasto(")/108/")
    End Sub

    Private Sub PictureBox67_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox67.Click
        InviaTasto(")/105/")
    End Sub

    Private Sub PictureBox68_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox68.Click
        InviaTasto(")/109/")
    End Sub

    Private Sub PictureBox69_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox69.Click
        InviaTasto(")/106/")
    End Sub

    Private Sub PictureBox70_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox70.Click
        InviaTasto(")/102/")
    End Sub

    Private Sub PictureBox71_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox71.Click
        InviaTasto(")/103/")
    End Sub

    Private Sub PictureBox72_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox72.Click
        InviaTasto(")/142/")
    End Sub

    Private Sub PictureBox73_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox73.Click
        InviaTasto(")/136/")
    End Sub

    Private Sub PictureBox74_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox74.Click
        InviaTasto(")/140/")
    End Sub

    Private Sub PictureBox75_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox75.Click
        InviaTasto(")/137/")
    End Sub

    Private Sub PictureBox76_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox76.Click
        InviaTasto(")/141/")
    End Sub

    Private Sub PictureBox77_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox77.Click
        InviaTasto(")/138/")
    End Sub

    Private Sub PictureBox78_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox78.Click
        InviaTasto(")/134/")
    End Sub

    Private Sub PictureBox79_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox79.Click
        InviaTasto(")/135/")
    End Sub

    Private Sub PictureBox80_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox80.Click
        InviaTasto(")/46/")
    End Sub

    Private Sub PictureBox81_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox81.Click
        InviaTasto(")/40/")
    End Sub

    Private Sub PictureBox82_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox82.Click
        InviaTasto(")/44/")
    End Sub

    Private Sub PictureBox83_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox83.Click
        InviaTasto(")/41/")
    End Sub

    Private Sub PictureBox84_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox84.Click
        InviaTasto(")/45/")
    End Sub

    Private Sub PictureBox85_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox85.Click
        InviaTasto(")/42/")
    End Sub

    Private Sub PictureBox86_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox86.Click
        InviaTasto(")/39/")
    End Sub

    ''' <summary>
    ''' Button handlers with no Modello test send the same string on every model, and their strings
    ''' end in the extra field '0/'.
    ''' </summary>
    Private Sub Button33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button33.Click
        InviaTasto(")/29/0/")
    End Sub

    Private Sub Button34_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button34.Click
        ' Two-way choice by case-insensitive substring: a Modello containing AURA anywhere, such
        ' as 'Aura 2', sends ')/102/', while every other value, including an empty string, sends
        ' ')/10/0/'. Modello must not be Nothing, because ToUpper is called on it.
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/102/")
        Else
            InviaTasto(")/10/0/")
        End If
    End Sub

    Private Sub Button35_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button35.Click
        InviaTasto(")/131/0/")
    End Sub

    Private Sub Button36_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button36.Click
        InviaTasto(")/60/0/")
    End Sub

    Private Sub Button37_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button37.Click
        InviaTasto(")/53/0/")
    End Sub

    Private Sub Button38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button38.Click
        ' Three-way choice tested in order: HELIOS or EDOPLUS first, then HYDRA, then AURA, so a
        ' value containing both HYDRA and AURA takes the HYDRA branch. A Modello that matches none
        ' of the three reaches no branch, so InviaTasto is not called and neither the click sound
        ' nor any send happens.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/12/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/34/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/136/")
        End If
    End Sub

    Private Sub Button51_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button51.Click
        ' Two-way form: every non-AURA model, HELIOS and EDOPLUS included, sends ')/118/0/'.
        ' Button26 uses the three-way test instead and sends ')/9/' for HELIOS or EDOPLUS.
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/11/")
        Else
            InviaTasto(")/118/0/")
        End If
    End Sub

    Private Sub Button74_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button74.Click
        InviaTasto(")/65/0/")
    End Sub

    Private Sub Button75_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button75.Click
        InviaTasto(")/7/0/")
    End Sub

    Private Sub Button76_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button76.Click
        InviaTasto(")/78/0/")
    End Sub

    Private Sub Button58_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button58.Click
        ' Sends the same string as Button75, so these two controls issue an identical command.
        InviaTasto(")/7/0/")
    End Sub

    Private Sub Button39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button39.Click
        ' On HELIOS or EDOPLUS this sends the same string as PictureBox57. Likewise Button40,
        ' Button41 and Button52 match PictureBox58, PictureBox59 and PictureBox60 on those models.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/72/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/61/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/106/")
        End If
    End Sub

    Private Sub Button40_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button40.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/76/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/62/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/105/")
        End If
    End Sub

    Private Sub Button41_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button41.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/73/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/70/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/104/")
        End If
    End Sub

    Private Sub Button44_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button44.Click
        ' On HELIOS or EDOPLUS this matches PictureBox65, and Button43 and Button42 likewise match
        ' PictureBox66 and PictureBox67, so each pair sends one command on those models.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/104/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/37/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/74/")
        End If
    End Sub

    Private Sub Button43_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button43.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/108/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/46/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/73/")
        End If
    End Sub

    Private Sub Button42_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button42.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/105/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/54/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/72/")
        End If
    End Sub

    Private Sub Button52_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button52.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/77/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/12/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/103/")
        End If
    End Sub

    Private Sub Button53_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button53.Click
        InviaTasto("6/1/")
    End Sub

    Private Sub Button54_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button54.Click
        InviaTasto(")/120/0/")
    End Sub

    Private Sub Button26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button26.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/9/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/118/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/11/")
        End If
    End Sub

    Private Sub Button29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button29.Click
        InviaTasto(")/117/0/")
    End Sub

    Private Sub Button30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button30.Click
        InviaTasto(")/114/0/")
    End Sub

    Private Sub Button27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button27.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/7/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/13/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/15/")
        End If
    End Sub

    Private Sub Button31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button31.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/44/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            ' The HYDRA branch sends the two-field ')/27/1/' that PictureBox26 sends on any model.
            InviaTasto(")/27/1/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/9/")
        End If
    End Sub

    Private Sub Button32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button32.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/41/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            ' As in Button31, the HYDRA branch reuses a two-field PictureBox string, here
            ' PictureBox27's ')/28/1/'.
            InviaTasto(")/28/1/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/8/")
        End If
    End Sub

    Private Sub Button28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button28.Click
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/6/")
        Else
            InviaTasto(")/90/0/")
        End If
    End Sub

    Private Sub Button72_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button72.Click
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/138/")
        Else
            InviaTasto(")/21/0/")
        End If
    End Sub

    Private Sub Button69_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button69.Click
        If Modello.ToUpper.Contains("AURA") Then
            ' The AURA branch here carries the '0/' field, unlike the other AURA branches, which
            ' send single-field strings.
            InviaTasto(")/14/0/")
        Else
            InviaTasto(")/35/0/")
        End If
    End Sub

    Private Sub Button73_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button73.Click
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/137/")
        Else
            InviaTasto(")/36/0/")
        End If
    End Sub

    Private Sub Button70_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button70.Click
        InviaTasto(")/51/0/")
    End Sub

    Private Sub Button48_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button48.Click
        ' Matches Button32 for HELIOS, EDOPLUS and AURA. Only the HYDRA string differs: ')/73/0/'
        ' here against ')/28/1/' there.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/41/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/73/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/8/")
        End If
    End Sub

    Private Sub Button47_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button47.Click
        ' On HELIOS or EDOPLUS this sends PictureBox73's string. Button46 and Button45 likewise
        ' send PictureBox74's and PictureBox75's strings on those models.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/136/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/22/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/42/")
        End If
    End Sub

    Private Sub Button46_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button46.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/140/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/30/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/41/")
        End If
    End Sub

    Private Sub Button45_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button45.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/137/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/38/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/40/")
        End If
    End Sub

    Private Sub Button50_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button50.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/40/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/69/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/10/")
        End If
    End Sub

    Private Sub Button49_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button49.Click
        ' Uses the two-way test, so for a Modello such as 'HELIOS' this sends ')/69/0/', whereas
        ' Button50 sends ')/40/' for the same model. Only on HYDRA do both buttons send ')/69/0/'.
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/9/")
        Else
            InviaTasto(")/69/0/")
        End If
    End Sub

    Private Sub Button55_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button55.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/109/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/4/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/71/")
        End If
    End Sub

    Private Sub Button61_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button61.Click
        InviaTasto(")/26/0/")
    End Sub

    Private Sub Button59_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button59.Click
        InviaTasto(")/9/0/")
    End Sub

    Private Sub Button56_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button56.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/141/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/6/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/39/")
        End If
    End Sub

    Private Sub Button62_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button62.Click
        InviaTasto(")/11/0/")
    End Sub


    Private Sub Button60_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button60.Click
        InviaTasto(")/1/0/")
    End Sub

    Private Sub Button57_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button57.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            InviaTasto(")/45/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/5/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/7/")
        End If
    End Sub

    Private Sub Button64_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button64.Click
        ' AURA gets the single-field ')/135/'; every other model gets ')/136/0/'.
        If Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/135/")
        Else
            InviaTasto(")/136/0/")
        End If
    End Sub

    Private Sub Button63_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button63.Click
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            ' Agrees with Button28 for HYDRA (')/90/0/') and AURA (')/6/'). For HELIOS or EDOPLUS
            ' it sends ')/39/', where Button28 sends ')/90/0/'.
            InviaTasto(")/39/")
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            InviaTasto(")/90/0/")
        ElseIf Modello.ToUpper.Contains("AURA") Then
            InviaTasto(")/6/")
        End If
    End Sub

    ''' <summary>
    ''' Every command string passes through here unchanged: no prefix, terminator or model check is
    ''' added. The routine plays the click sound, sends cCm through the routine that CommType
    ''' selects, and wraps the send with LockKey and Timer2.
    ''' </summary>
    Private Sub InviaTasto(ByVal cCm As String)
        ' If LockKey is already True, the call returns before the sound, so a dropped click is
        ' silent as well as unsent.
        If LockKey = True Then Exit Sub
        ' Play with only a file path plays in the background, so the send below does not wait for
        ' the sound to finish.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim ok As Boolean
        ' LockKey is set and Timer2 is stopped before the send, so a second call during the send
        ' is dropped by the guard above and the timer cannot tick while the send runs.
        LockKey = True
        Timer2.Enabled = False
        ok = False
        ' The values 1 and 2 each pick one routine. Any other value, 0 or negative included, falls
        ' through to InviaUnoTCP.
        If CommType = 1 Then
            ok = InviaUnoRS232(cCm)
        ElseIf CommType = 2 Then
            ok = InviaUnoUDP(cCm)
        Else
            ok = InviaUnoTCP(cCm)
        End If
        ' LockKey is cleared once the send routine returns, whatever it reported. There is no Try
        ' block, so an exception from a send routine skips these lines and leaves LockKey True and
        ' Timer2 disabled.
        LockKey = False
        ' Setting Interval and then Enabled restarts the count, so Timer2's next tick comes 200 ms
        ' after the send finishes rather than on its old schedule.
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub


    ''' <summary>
    ''' Button10 and PictureBox2 both close the form after the click sound. The sound plays in the
    ''' background, so Close does not wait for it.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' Sets the two selection values before showing Documentazione. This form is then hidden rather
    ''' than closed, so its controls and fields keep their state for a later Show.
    ''' </summary>
    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        DocuSele = 6
        SeleDocumento = 1
        Documentazione.Show()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Tests only the last character of the trimmed text against '0'..'9' (Asc 48 to 57), which
    ''' suits a check that runs on every keystroke. For example, '12a' ends in 'a', and Asc 97 &gt;
    ''' 57, so lRitorno becomes True. Empty or all-space text leaves lRitorno False.
    ''' </summary>
    Private Sub CheckNum(ByVal dato As String)
        dato = dato.Trim
        lRitorno = False
        If dato.Length > 0 Then
            If Asc(dato.Substring(dato.Length - 1, 1)) < 48 Then
                lRitorno = True
            ElseIf Asc(dato.Substring(dato.Length - 1, 1)) > 57 Then
                lRitorno = True
            End If
        End If

        If lRitorno = True Then
            ' MsgBox is modal, so the Stop below runs only after the user dismisses the box,
            ' cutting off the error sound if it is still playing.
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE! I caratteri consentiti sono da 0 a 9!", MsgBoxStyle.Exclamation, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        End If
    End Sub


    ''' <summary>
    ''' TextBox4 and TextBox9 to TextBox13 repeat this pattern: skip while linit is set, validate
    ''' the trimmed text with CheckNum, and empty the box if lRitorno comes back True.
    ''' </summary>
    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox5.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            ' The whole box is emptied, not just the bad character. Setting Text raises
            ' TextChanged again, and that nested call validates an empty string, which passes and
            ' resets lRitorno to False. This call is already inside the If, so it still goes on to
            ' Focus.
            TextBox5.Text = ""
            TextBox5.Focus()
        End If
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox4.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            TextBox4.Text = ""
            TextBox4.Focus()
        End If
    End Sub

    Private Sub TextBox9_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox9.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox9.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            TextBox9.Text = ""
            TextBox9.Focus()
        End If
    End Sub

    Private Sub TextBox10_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox10.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox10.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            TextBox10.Text = ""
            TextBox10.Focus()
        End If
    End Sub

    Private Sub TextBox11_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox11.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox11.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            TextBox11.Text = ""
            TextBox11.Focus()
        End If
    End Sub

    Private Sub TextBox12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox12.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox12.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            TextBox12.Text = ""
            TextBox12.Focus()
        End If
    End Sub

    Private Sub TextBox13_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox13.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox13.Text.Trim
        CheckNum(str)
        If lRitorno = True Then
            TextBox13.Text = ""
            TextBox13.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Accepts digits with a comma as separator, and receives text its callers have already
    ''' trimmed. Empty text passes. A last character outside '0'..'9' fails unless it is a comma, so
    ''' '3,' passes while '3.' fails (Asc 46 &lt; 48). A digit in last place starts a scan of the
    ''' whole string.
    ''' </summary>
    Private Sub CheckNum1(ByVal dato As String)
        lRitorno = False
        If dato <> "" Then
            If Asc(dato.Substring(dato.Length - 1, 1)) < 48 Then
                lRitorno = True
                If dato.Substring(dato.Length - 1, 1) = "," Then
                    lRitorno = False
                End If
            ElseIf Asc(dato.Substring(dato.Length - 1, 1)) > 57 Then
                lRitorno = True

            Else
                ' The scan runs only when the last character is a digit. The first comma is
                ' accepted and the scan goes on. It stops at any other character outside
                ' '0'..'9', or at a second comma. For example, "1,x5" fails at 'x'.
                For k As Integer = 1 To dato.Length
                    If Asc(dato.Substring(k - 1, 1)) < 48 Then
                        lRitorno = True
                        ' IndexOf gives the position of the first comma only, so this test holds
                        ' for that comma and fails for any later one. In '1,2,3' the second comma
                        ' sits at index 3 while IndexOf returns 1, so lRitorno stays True and the
                        ' loop exits.
                        If dato.Substring(k - 1, 1) = "," AndAlso dato.IndexOf(",") = k - 1 Then
                            lRitorno = False
                        End If
                        If lRitorno Then Exit For
                    ElseIf Asc(dato.Substring(k - 1, 1)) > 57 Then
                        lRitorno = True
                        Exit For
                    End If
                Next
            End If
        End If
        ' The message is shown here, before the caller empties the box. Unlike CheckNum, no error
        ' sound is played.
        If lRitorno Then MsgBox("I caratteri consentiti sono da 0 a 9 e la virgola come separatore!", MsgBoxStyle.Exclamation, "Errore")
    End Sub

    ''' <summary>
    ''' TextBox16, TextBox15, TextBox14, TextBox7 and TextBox8 follow the TextBox5 pattern but call
    ''' CheckNum1, so a comma is allowed. Emptying the box re-enters this handler with an empty
    ''' string, which CheckNum1 passes.
    ''' </summary>
    Private Sub TextBox16_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox16.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox16.Text.Trim
        CheckNum1(str)
        If lRitorno = True Then
            TextBox16.Text = ""
            TextBox16.Focus()
        End If
    End Sub

    Private Sub TextBox15_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox15.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox15.Text.Trim
        CheckNum1(str)
        If lRitorno = True Then
            TextBox15.Text = ""
            TextBox15.Focus()
        End If
    End Sub

    Private Sub TextBox14_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox14.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox14.Text.Trim
        CheckNum1(str)
        If lRitorno = True Then
            TextBox14.Text = ""
            TextBox14.Focus()
        End If
    End Sub

    Private Sub TextBox7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox7.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox7.Text.Trim
        CheckNum1(str)
        If lRitorno = True Then
            TextBox7.Text = ""
            TextBox7.Focus()
        End If
    End Sub

    Private Sub TextBox8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged
        If linit = True Then Exit Sub
        Dim str As String = TextBox8.Text.Trim
        CheckNum1(str)
        If lRitorno = True Then
            TextBox8.Text = ""
            TextBox8.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter (ChrW(13)) moves focus to the next box, and each handler names its own target, so
    ''' reordering the chain means editing each of them. From TextBox16 on, the chain alternates
    ''' comma boxes and digit-only boxes: 16, 9, 15, 10, 14, 11, 7, 12, 8, 13.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox4.Focus()
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        ' TextBox6 comes between digit-only TextBox4 and comma-accepting TextBox16 in the chain.
        If e.KeyChar = ChrW(13) Then TextBox6.Focus()
    End Sub

    Private Sub TextBox6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox6.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox16.Focus()
    End Sub

    Private Sub TextBox16_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox16.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox9.Focus()
    End Sub

    Private Sub TextBox9_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox9.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox15.Focus()
    End Sub

    Private Sub TextBox15_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox15.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox10.Focus()
    End Sub

    Private Sub TextBox10_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox10.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox14.Focus()
    End Sub

    Private Sub TextBox14_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox14.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox11.Focus()
    End Sub

    Private Sub TextBox11_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox11.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox7.Focus()
    End Sub

    Private Sub TextBox7_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox7.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox12.Focus()
    End Sub

    Private Sub TextBox12_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox12.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox8.Focus()
    End Sub

    Private Sub TextBox8_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox8.KeyPress
        If e.KeyChar = ChrW(13) Then TextBox13.Focus()
    End Sub

    Private Sub TextBox13_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox13.KeyPress
        ' This is the last link: Enter in TextBox13 moves focus off the boxes and onto Button19.
        If e.KeyChar = ChrW(13) Then Button19.Focus()
    End Sub

End Class
