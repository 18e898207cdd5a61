' A fish-baking game form. Each bake click uses a roll from 1 to 10, taken when the bake button is
' entered, and counts the fish as baked or burnt; the bake and catch buttons then swap so they
' alternate. Writing the roll into lblCheck fires its TextChanged handler, which refreshes the
' totals boxes and the skill rating.
Namespace Fish
Public Class frmFish

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Last roll, reused by the next bake click.
    ''' </summary>
    Private number As Integer
    ''' <summary>
    ''' Tallies; each bake adds one to fish and one to exactly one of baked or burnt, so fish always
    ''' equals baked plus burnt.
    ''' </summary>
    Private fish As Integer
    Private baked As Integer
    Private burnt As Integer
    Private skill As String

    Shared Sub Main()
        ' Seeds Rnd from the timer so rolls differ between runs.
        Randomize()
        Application.Run(New frmFish)
    End Sub

    Private Sub btnBake_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBake.MouseEnter, btnBake.Enter
        ' Rolls 1 to 10 each time the pointer or the focus enters the button, since Rnd() is in [0, 1):
        ' Int(0.37 * 10 + 1) = 4. The focus enters it at the start and on each catch, so Enter alone rolls too.
        number = Int((Rnd() * 10) + 1)
    End Sub

    Private Sub btnBake_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBake.Click
        fish = fish + 1
        Me.picFishN.Visible = False
        ' Rolls 1 to 5 count as baked and 6 to 10 as burnt, so every roll takes exactly one
        ' branch.
        If number < 6 Then
            baked = baked + 1
            With Me.picFishB
                .Visible = True
                .BringToFront()
            End With
            With Me.lblBaked
                .Visible = True
                .BringToFront()
            End With
        End If
        If number > 5 Then
            burnt = burnt + 1
            With Me.picBurnt
                .Visible = True
                .BringToFront()
            End With
            With Me.lblBurnt
                .Visible = True
                .BringToFront()
            End With
        End If
        With Me.btnBake
            .Visible = False
        End With
        With Me.btnCatch
            .Visible = True
            .BringToFront()
        End With
        With Me.lblCheck
            ' Setting the text fires lblCheck_TextChanged, which refreshes the totals.
            .Text = number
            .BringToFront()
        End With
        ' Pressing Enter now clicks catch.
        Me.AcceptButton = Me.btnCatch
        Me.btnCatch.Focus()
    End Sub

    Private Sub btnCatch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCatch.Click
        With Me.lblBaked
            .Visible = False
            .SendToBack()
        End With
        Me.picFishB.Visible = False
        With Me.lblBurnt
            .Visible = False
            .SendToBack()
        End With
        Me.picBurnt.Visible = False
        With Me.picFishN
            .Visible = True
            .BringToFront()
        End With
        With Me.btnCatch
            .Visible = False
        End With
        With Me.btnBake
            .Visible = True
            .BringToFront()
        End With
        With Me.lblCheck
            ' Clearing the label makes sure the next roll's text is a change, even if it repeats
            ' the last number, so the totals still refresh.
            .Text = ""
            .BringToFront()
        End With
        Me.AcceptButton = Me.btnBake
        ' Focusing bake fires its Enter handler, which rolls the next number.
        Me.btnBake.Focus()
    End Sub

    Private Sub btnTotals_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTotals.Click
        Me.Height = 360
        Me.Width = 616
        Me.grpTotals.Visible = True
    End Sub

    Private Sub lblCheck_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCheck.TextChanged
        Me.txtFish.Text = fish
        Me.txtBaked.Text = baked
        Me.txtBurnt.Text = burnt
        ' The checks run in order, and a later match overrides an earlier one: with 600 baked, 500
        ' burnt and 1100 fish, "Chef" is set and then replaced by "Holy Crap".
        If (baked > burnt) And (fish < 500) Then
            skill = "Good"
            Me.txtSkill.ForeColor = Color.Green
        End If
        If baked < burnt And fish < 500 Then
            skill = "Poor"
            Me.txtSkill.ForeColor = Color.Red
        End If
        If baked = burnt Then
            skill = "eh, whatever"
            Me.txtSkill.ForeColor = Color.Black
        End If
        If (baked > burnt) And (fish > 500) Then
            skill = "Chef"
            Me.txtSkill.ForeColor = Color.Green
        End If
        If (baked < burnt) And (fish > 500) Then
            skill = "You Suck"
            Me.txtSkill.ForeColor = Color.Red
        End If
        If (baked > burnt) And (fish > 1000) Then
            skill = "Holy Crap"
            Me.txtSkill.ForeColor = Color.Gold
        End If
        If (baked < burnt) And (fish > 1000) Then
            skill = "Weetarwd"
            Me.txtSkill.ForeColor = Color.Red
        End If
        Me.txtSkill.Text = skill
    End Sub

End Class
End Namespace
