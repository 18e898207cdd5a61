' Tests the fish-baking form by showing it, driving its buttons and reading its controls back,
' with reflection used to reach a protected mouse handler and private counters. Each test gets its
' own shown form, and Application.DoEvents is pumped after actions so handlers finish before
' asserts. State changes in two ways: Bake rolls through the UI, while SetCounts writes the
' counters directly and then changes lblCheck's text. Parallel runs are disabled because TextDrawn
' copies pixels from the one shared screen.
Imports System.Reflection
Imports Fish

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Jobs 9 to 12 on the real form, shown under Xvfb.</summary>
Public NotInheritable Class FrmFishTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so every test starts from a fresh form.
    ''' </summary>
    Private ReadOnly form As New frmFish()

    Public Sub New()
        form.Show()
        ' Lets the newly shown form handle its pending load and paint messages before any control
        ' is read.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Function Find(Of T As Control)(name As String) As T
        ' The recursive search finds controls nested in containers. Indexing throws if no control
        ' has the name, and CType throws if it has another type.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The pointer enters "Bake Fish" (which rolls), then the button is pressed.</summary>
    Private Function Bake() As Integer
        Dim bakeButton = Find(Of Button)("btnBake")
        ' OnMouseEnter is protected on Control, so reflection is needed to raise MouseEnter
        ' without a real pointer. It runs before the click, so the roll exists before the press.
        GetType(Control).GetMethod("OnMouseEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bakeButton, New Object() {EventArgs.Empty})
        bakeButton.PerformClick()
        Application.DoEvents()
        ' Throws if the label does not hold an integer.
        Return Integer.Parse(Find(Of Label)("lblCheck").Text)
    End Function

    ''' <summary>Whether the screen shows pixels of the label's text colour inside the label.</summary>
    Private Function TextDrawn(label As Label) As Boolean
        ' Repaints synchronously, so the screen copy below sees current text.
        form.Refresh()
        Using shot As New Bitmap(label.Width, label.Height)
            Using g = Graphics.FromImage(shot)
                ' Copies the label's on-screen area from its top-left in screen coordinates. The
                ' form must be visible and uncovered.
                g.CopyFromScreen(label.PointToScreen(Point.Empty), Point.Empty, label.Size)
            End Using
            For x = 0 To shot.Width - 1
                For y = 0 To shot.Height - 1
                    ' Needs an exact ARGB match, so anti-aliased edge pixels don't count, but one
                    ' matching pixel is enough.
                    If shot.GetPixel(x, y).ToArgb() = label.ForeColor.ToArgb() Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    ''' <summary>The raw fish alone is shown, and "Bake Fish" is the button and the Enter key's.</summary>
    Private Sub AssertReadyToBake()
        Assert.True(Find(Of PictureBox)("picFishN").Visible)
        Assert.False(Find(Of PictureBox)("picFishB").Visible OrElse Find(Of PictureBox)("picBurnt").Visible)
        Assert.False(Find(Of Label)("lblBaked").Visible OrElse Find(Of Label)("lblBurnt").Visible)
        Assert.True(Find(Of Button)("btnBake").Visible)
        Assert.False(Find(Of Button)("btnCatch").Visible)
        ' The same instance as AcceptButton means Enter presses Bake.
        Assert.Same(Find(Of Button)("btnBake"), form.AcceptButton)
    End Sub

    Private Sub SetCounts(fishCount As Integer, bakedCount As Integer, burntCount As Integer)
        For Each pair In {("fish", fishCount), ("baked", bakedCount), ("burnt", burntCount)}
            ' Each name must be a private instance field, or GetField returns Nothing and SetValue
            ' throws.
            GetType(frmFish).GetField(pair.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, pair.Item2)
        Next
        ' A new GUID always differs from the current text, so a text-change handler fires. The
        ' tier tests read totals right after this with no other trigger.
        Find(Of Label)("lblCheck").Text = Guid.NewGuid().ToString()
    End Sub

    <Fact>
    Public Sub StartsWithTheBakeButtonAndTheRawFish()
        Assert.Equal("Fish Baking", form.Text)
        Assert.NotNull(Find(Of PictureBox)("picFishN").Image)
        AssertReadyToBake()
    End Sub

    <Fact>
    Public Sub BakingRollsOneToFiveAsBakedAndSixToTenAsBurntAndDrawsTheMessage()
        Dim sawBaked = False, sawBurnt = False
        ' The loop stops early once both outcomes have been seen, and allows up to 200 rounds.
        For i = 1 To 200
            If sawBaked AndAlso sawBurnt Then Exit For
            Dim roll = Bake()
            Assert.InRange(roll, 1, 10)
            ' A roll of 5 counts as baked and 6 as burnt.
            Dim isBaked = roll <= 5
            Assert.Equal(isBaked, Find(Of PictureBox)("picFishB").Visible)
            Assert.Equal(isBaked, Find(Of Label)("lblBaked").Visible)
            Assert.Equal(Not isBaked, Find(Of PictureBox)("picBurnt").Visible)
            Assert.Equal(Not isBaked, Find(Of Label)("lblBurnt").Visible)
            Assert.True(Find(Of Button)("btnCatch").Visible)
            Assert.False(Find(Of Button)("btnBake").Visible)
            Assert.Same(Find(Of Button)("btnCatch"), form.AcceptButton)
            ' Pixels are checked only on the first bake of each kind, which keeps screen copies
            ' few.
            If isBaked AndAlso Not sawBaked Then Assert.True(TextDrawn(Find(Of Label)("lblBaked")))
            If Not isBaked AndAlso Not sawBurnt Then Assert.True(TextDrawn(Find(Of Label)("lblBurnt")))
            sawBaked = sawBaked Or isBaked
            sawBurnt = sawBurnt Or Not isBaked
            ' Catching resets the form for the next round.
            Find(Of Button)("btnCatch").PerformClick()
        Next
        Assert.True(sawBaked AndAlso sawBurnt)
    End Sub

    <Fact>
    Public Sub PressingEnterAloneRollsEachFishAfresh()
        Dim rolls As New HashSet(Of Integer)
        For i = 1 To 40
            ' The presses alternate: the first hits Bake, and the second hits Catch, which is then
            ' the accept button. No mouse-enter is raised here.
            form.AcceptButton.PerformClick()
            Application.DoEvents()
            rolls.Add(Integer.Parse(Find(Of Label)("lblCheck").Text))
            form.AcceptButton.PerformClick()
            Application.DoEvents()
        Next
        Assert.DoesNotContain(0, rolls)
        Assert.Contains(rolls, Function(roll) roll > 5)
    End Sub

    <Fact>
    Public Sub CatchingANewFishBringsBackTheRawFish()
        Bake()
        Find(Of Button)("btnCatch").PerformClick()
        Application.DoEvents()
        AssertReadyToBake()
    End Sub

    <Fact>
    Public Sub SeeTotalsShowsTheCountsInsideTheWindowAndEachBakeRefreshesThem()
        Find(Of Button)("btnTotals").PerformClick()
        Application.DoEvents()
        Dim totals = Find(Of GroupBox)("grpTotals")
        Assert.True(totals.Visible)
        ' The group box must end within the client width.
        Assert.True(totals.Right <= form.ClientSize.Width)

        Dim bakedCount = 0
        For i = 1 To 3
            ' For rolls 2, 7 and 5, bakedCount is 2 and burnt is 3 − 2 = 1.
            If Bake() <= 5 Then bakedCount += 1
            Find(Of Button)("btnCatch").PerformClick()
        Next
        Assert.Equal("3", Find(Of TextBox)("txtFish").Text)
        Assert.Equal(bakedCount.ToString(), Find(Of TextBox)("txtBaked").Text)
        Assert.Equal((3 - bakedCount).ToString(), Find(Of TextBox)("txtBurnt").Text)
        ' Only non-empty, because the tier depends on random rolls.
        Assert.NotEqual("", Find(Of TextBox)("txtSkill").Text)
    End Sub

    ''' <summary>
    ''' The same 2:1 split gives Good at 10 fish, Chef at 600 and Holy Crap at 1200, and equal
    ''' counts give "eh, whatever".
    ''' </summary>
    <Theory>
    <InlineData(10, 6, 4, "Good", "Green")>
    <InlineData(10, 4, 6, "Poor", "Red")>
    <InlineData(10, 5, 5, "eh, whatever", "Black")>
    <InlineData(600, 400, 200, "Chef", "Green")>
    <InlineData(600, 200, 400, "You Suck", "Red")>
    <InlineData(1200, 800, 400, "Holy Crap", "Gold")>
    <InlineData(1200, 400, 800, "Weetarwd", "Red")>
    Public Sub SkillTiersAndColoursFollowTheCounts(fishCount As Integer, bakedCount As Integer, burntCount As Integer, skill As String, colour As String)
        SetCounts(fishCount, bakedCount, burntCount)
        Dim txtSkill = Find(Of TextBox)("txtSkill")
        Assert.Equal(skill, txtSkill.Text)
        ' Color equality also compares named state, so ForeColor must be set from the named
        ' colour, not from an equal ARGB value.
        Assert.Equal(Color.FromName(colour), txtSkill.ForeColor)
        Assert.Equal(fishCount.ToString(), Find(Of TextBox)("txtFish").Text)
    End Sub

    <Fact>
    Public Sub AtExactlyFiveHundredFishWithUnequalCountsTheSkillKeepsItsLastValue()
        ' The first call sets Good. At 500 fish with unequal counts, no tier replaces it.
        SetCounts(10, 6, 4)
        SetCounts(500, 100, 400)
        Assert.Equal("Good", Find(Of TextBox)("txtSkill").Text)
    End Sub
End Class
