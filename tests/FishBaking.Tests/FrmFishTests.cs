using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Fish;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FishBaking.Tests;

/// <summary>Jobs 9 to 12 on the real form, shown under Xvfb.</summary>
public sealed class FrmFishTests : IDisposable
{
    private readonly frmFish form = new frmFish();

    public FrmFishTests()
    {
        form.Show();
        Application.DoEvents();
    }

    public void Dispose() => form.Dispose();

    private T Control<T>(string name) where T : Control => (T)form.Controls.Find(name, true)[0];

    /// <summary>The pointer enters "Bake Fish" (which rolls), then the button is pressed.</summary>
    private int Bake()
    {
        Button bake = Control<Button>("btnBake");
        typeof(Control).GetMethod("OnMouseEnter", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(bake, new object[] { EventArgs.Empty });
        bake.PerformClick();
        Application.DoEvents();
        return int.Parse(Control<Label>("lblCheck").Text);
    }

    private void SetCounts(int fish, int baked, int burnt)
    {
        foreach (var (name, value) in new[] { ("fish", fish), ("baked", baked), ("burnt", burnt) })
            typeof(frmFish).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, value);
        Control<Label>("lblCheck").Text = Guid.NewGuid().ToString();
    }

    [Fact]
    public void StartsWithTheBakeButtonAndTheRawFish()
    {
        Assert.Equal("Fish Baking", form.Text);
        Assert.True(Control<Button>("btnBake").Visible);
        Assert.False(Control<Button>("btnCatch").Visible);
        Assert.True(Control<PictureBox>("picFishN").Visible);
        Assert.NotNull(Control<PictureBox>("picFishN").Image);
        Assert.Same(Control<Button>("btnBake"), form.AcceptButton);
    }

    [Fact]
    public void BakingRollsOneToFiveAsBakedAndSixToTenAsBurnt()
    {
        bool sawBaked = false, sawBurnt = false;
        for (int i = 0; i < 200 && !(sawBaked && sawBurnt); i++)
        {
            int roll = Bake();
            Assert.InRange(roll, 1, 10);
            bool baked = roll <= 5;
            Assert.Equal(baked, Control<PictureBox>("picFishB").Visible);
            Assert.Equal(baked, Control<Label>("lblBaked").Visible);
            Assert.Equal(!baked, Control<PictureBox>("picBurnt").Visible);
            Assert.Equal(!baked, Control<Label>("lblBurnt").Visible);
            Assert.True(Control<Button>("btnCatch").Visible);
            Assert.False(Control<Button>("btnBake").Visible);
            Assert.Same(Control<Button>("btnCatch"), form.AcceptButton);
            sawBaked |= baked;
            sawBurnt |= !baked;
            Control<Button>("btnCatch").PerformClick();
        }
        Assert.True(sawBaked && sawBurnt);
    }

    [Fact]
    public void CatchingANewFishBringsBackTheRawFish()
    {
        Bake();
        Control<Button>("btnCatch").PerformClick();
        Application.DoEvents();
        Assert.True(Control<PictureBox>("picFishN").Visible);
        Assert.False(Control<PictureBox>("picFishB").Visible || Control<PictureBox>("picBurnt").Visible);
        Assert.False(Control<Label>("lblBaked").Visible || Control<Label>("lblBurnt").Visible);
        Assert.True(Control<Button>("btnBake").Visible);
        Assert.False(Control<Button>("btnCatch").Visible);
        Assert.Same(Control<Button>("btnBake"), form.AcceptButton);
    }

    [Fact]
    public void SeeTotalsShowsTheCountsInsideTheWindowAndEachBakeRefreshesThem()
    {
        Control<Button>("btnTotals").PerformClick();
        Application.DoEvents();
        GroupBox totals = Control<GroupBox>("grpTotals");
        Assert.True(totals.Visible);
        Assert.True(totals.Right <= form.ClientSize.Width);

        int baked = 0;
        for (int i = 0; i < 3; i++)
        {
            baked += Bake() <= 5 ? 1 : 0;
            Control<Button>("btnCatch").PerformClick();
        }
        Assert.Equal("3", Control<TextBox>("txtFish").Text);
        Assert.Equal(baked.ToString(), Control<TextBox>("txtBaked").Text);
        Assert.Equal((3 - baked).ToString(), Control<TextBox>("txtBurnt").Text);
        Assert.NotEqual("", Control<TextBox>("txtSkill").Text);
    }

    [Theory]
    [InlineData(10, 6, 4, "Good", "Green")]
    [InlineData(10, 4, 6, "Poor", "Red")]
    [InlineData(10, 5, 5, "eh, whatever", "Black")]
    [InlineData(600, 400, 200, "Chef", "Green")]
    [InlineData(600, 200, 400, "You Suck", "Red")]
    [InlineData(1200, 800, 400, "Holy Crap", "Gold")]
    [InlineData(1200, 400, 800, "Weetarwd", "Red")]
    public void SkillTiersAndColoursFollowTheCounts(int fish, int baked, int burnt, string skill, string colour)
    {
        SetCounts(fish, baked, burnt);
        TextBox txtSkill = Control<TextBox>("txtSkill");
        Assert.Equal(skill, txtSkill.Text);
        Assert.Equal(Color.FromName(colour), txtSkill.ForeColor);
        Assert.Equal(fish.ToString(), Control<TextBox>("txtFish").Text);
    }

    [Fact]
    public void AtExactlyFiveHundredFishWithUnequalCountsTheSkillKeepsItsLastValue()
    {
        SetCounts(10, 6, 4);
        SetCounts(500, 100, 400);
        Assert.Equal("Good", Control<TextBox>("txtSkill").Text);
    }
}
