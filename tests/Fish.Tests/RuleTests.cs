/*
 * Checks the rules the editor builds on, mostly on objects made directly: the splines,
 * MoveCreature's lengths and bends, the three-segment floor, pattern combining, TextField bounds
 * and parsing, when controls let go, where an anchored field is drawn, and a PathCreature with no
 * usable path. Tests that build UI elements or a PathCreature first read Window.Game, which runs
 * Window's static constructor and so creates the one shared Game1.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Fish.Patterns;
using Fish.UI;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

namespace Fish.Tests;

/// <summary>The rules the editor's jobs rest on.</summary>
public class RuleTests
{
    private static readonly Vector2[] Points = { new(0, 0), new(100, 40), new(160, 150), new(300, 120) };

    [Fact]
    public void SplinePassesThroughItsControlPointsWithSmoothJoins()
    {
        Spline spline = new Spline(Points);
        // Segment i must start at point i (t = 0) and end at point i + 1 (t = 1) within 0.01, and
        // after the first segment the derivative just before each join must match the one just
        // after within 0.1.
        for (int i = 0; i < spline.Segments; i++)
        {
            Assert.True(Vector2.Distance(Points[i], spline.CalculateSplinePoint(i, 0)) < 0.01f);
            Assert.True(Vector2.Distance(Points[i + 1], spline.CalculateSplinePoint(i, 1)) < 0.01f);
            if (i > 0)
                Assert.True(Vector2.Distance(spline.CalculateSplineDeriv(i - 1, 0.99999f), spline.CalculateSplineDeriv(i, 0.00001f)) < 0.1f);
        }
        // SamplePoint takes a fraction of the curve, so 1 gives the last point; a curve joining
        // two points is never shorter than the straight line between them.
        Assert.Equal(Points[^1], spline.SamplePoint(1f));
        Assert.True(spline.Length >= Vector2.Distance(Points[0], Points[^1]));
    }

    [Fact]
    public void RadiusSplinePassesThroughEachSegmentsRadius()
    {
        // Each point is (position along the body, radius); the segments are 60, 50 and 90 wide,
        // and the length is the x span, 200 - 0 = 200.
        Vector2[] radii = { new(0, 20), new(60, 35), new(110, 10), new(200, 25) };
        SingleSpline spline = new SingleSpline(radii);
        Assert.Equal(200f, spline.Length);
        for (int i = 0; i < spline.Segments; i++)
        {
            Assert.Equal(radii[i].Y, spline.CalculateSplinePoint(i, 0), 2);
            Assert.Equal(radii[i + 1].Y, spline.CalculateSplinePoint(i, 1), 2);
        }
        // Slope and curvature along x match at each join, though the segments differ in width.
        const float h = 0.001f;
        for (int i = 0; i < spline.Segments - 1; i++)
        {
            // Derivatives are per unit t of one segment, so dividing by its width gives slope per
            // unit x, and a difference over h divided by the width squared gives curvature; at the
            // first join the widths are 60 and 50.
            float before = radii[i + 1].X - radii[i].X, after = radii[i + 2].X - radii[i + 1].X;
            Assert.Equal(spline.CalculateSplineDeriv(i, 1) / before, spline.CalculateSplineDeriv(i + 1, 0) / after, 2);
            float curvatureBefore = (spline.CalculateSplineDeriv(i, 1) - spline.CalculateSplineDeriv(i, 1 - h)) / h / (before * before);
            float curvatureAfter = (spline.CalculateSplineDeriv(i + 1, h) - spline.CalculateSplineDeriv(i + 1, 0)) / h / (after * after);
            Assert.Equal(curvatureBefore, curvatureAfter, 3);
        }
        // 60 / 200 = 0.3 of the length lands on the second point, whose radius is 35.
        Assert.Equal(35f, spline.SamplePoint(60f / 200f), 2);
    }

    [Fact]
    public void MoveCreatureKeepsEachLengthAndOpensSharpBends()
    {
        // At (60, 0) the body nearly folds back; MoveCreature is expected to set every gap to
        // defaultLength rather than keep the given spacing, and to open each bend to at least
        // minAngle, less 0.01.
        Creature creature = new Creature(new[] { new Vector2(0, 0), new Vector2(60, 0), new Vector2(0, 5), new Vector2(60, 10) });
        creature.MoveCreature(new Vector2(200, 200), 0);
        Assert.Equal(new Vector2(200, 200), creature.SegmentPosition(0));
        for (int i = 0; i < creature.NumSegments - 1; i++)
            Assert.Equal(CreatureSegment.defaultLength, Vector2.Distance(creature.SegmentPosition(i), creature.SegmentPosition(i + 1)), 2);
        for (int i = 1; i < creature.NumSegments - 1; i++)
        {
            float angle = MyFuncs.AngleBetweenVectors(creature.SegmentPosition(i - 1), creature.SegmentPosition(i), creature.SegmentPosition(i + 1));
            Assert.True(angle >= CreatureSegment.minAngle - 0.01f, $"bend {i} is {MathHelper.ToDegrees(angle)} degrees");
        }
    }

    [Fact]
    public void RemoveSegmentStopsAtThree()
    {
        // Four segments and two removals: the first leaves three, the second is refused.
        Creature creature = new Creature(new[] { new Vector2(0, 0), new Vector2(60, 0), new Vector2(120, 0), new Vector2(180, 0) });
        creature.RemoveSegment(1);
        creature.RemoveSegment(1);
        Assert.Equal(3, creature.NumSegments);
    }

    [Fact]
    public void CombinePatternsStacksThemSortedByHeightWithTheirTrianglesKept()
    {
        List<Pattern> patterns = new() { new TrianglePattern(), new StarPattern(), new TrianglePattern(true, 0.2f, true, 0.1f) };
        Mesh combined = Pattern.CombinePatterns(patterns);

        // Nothing is dropped or merged: the counts are the sums over the patterns, vertices run in
        // non-decreasing y, and Verify must pass.
        Assert.Equal(patterns.Sum(p => p.points.Length), combined.Vertices.Count);
        Assert.Equal(patterns.Sum(p => p.triangles.Length), combined.Triangles.Count);
        Assert.True(combined.Vertices.Zip(combined.Vertices.Skip(1), (a, b) => a.Y <= b.Y).All(ordered => ordered));
        Assert.True(combined.Verify());

        // The star follows the first triangle, shifted down so its top meets the triangle's bottom.
        float shift = patterns[0].LowestY - patterns[1].HighestY;
        Vector2 starTop = patterns[1].points[patterns[1].triangles[48]] + Vector2.UnitY * shift;
        Assert.Contains(starTop, combined.Vertices);
        // The first pattern's triangles lead the combined mesh unshifted, naming the same
        // positions as in the pattern.
        for (int t = 0; t < patterns[0].triangles.Length; t++)
            Assert.Equal(patterns[0].points[patterns[0].triangles[t]], combined.Vertices[combined.Triangles[t]]);
    }

    [Fact]
    public void TextFieldBoundsAndParsesItsNumber()
    {
        _ = Window.Game;
        TextField field = new TextField { Text = "123.456", MinValue = 1f, MaxValue = 100f };
        Assert.Equal(100f, field.GetValue());
        field.Text = "12.3456";
        field.MaxValue = 100f;
        // 12.3456 is cut to two decimals, not rounded: 12.34, which a three-place comparison tells
        // apart from 12.35.
        Assert.Equal(12.34f, field.GetValue(), 3);
        field.Text = "";
        field.MinValue = 5f;
        Assert.Equal("5", field.Text);

        // Without decimals the fraction is cut, so 7.9 gives 7, not 8, and a lone point gives 0.
        TextField whole = new TextField { allowDecimal = false, MinValue = 0f, MaxValue = 255f, Text = "7.9" };
        whole.MaxValue = 255f;
        Assert.Equal("7", whole.Text);

        whole.Text = ".";
        whole.MaxValue = 255f;
        Assert.Equal("0", whole.Text);
    }

    [Fact]
    public void ButtonsAndFieldsLetGoWhenTheMouseIsReleasedAnywhere()
    {
        _ = Window.Game;
        // Both controls span 100 to 150 on each axis: 120 is over them, 300 is away from them.
        Button button = new Button { Position = new Vector2(100, 100), Scale = new Vector2(50, 50) };
        TextField field = new TextField { Position = new Vector2(100, 100), Scale = new Vector2(50, 50) };
        bool heldOver = false;
        button.OnHold += _ => heldOver = true;
        // Pressed over the control and released away from it; then pressed elsewhere and moved onto it.
        MouseAt(ButtonState.Released, 120);
        MouseAt(ButtonState.Pressed, 120);
        button.Update();
        field.Update();
        Assert.True(button.Held && field.Held);
        MouseAt(ButtonState.Released, 300);
        button.Update();
        field.Update();
        Assert.False(button.Held || field.Held);
        // A press begun at 300 and then dragged onto the button must not count as holding it.
        MouseAt(ButtonState.Pressed, 300);
        button.Update();
        MouseAt(ButtonState.Pressed, 120);
        button.Update();
        Assert.False(heldOver);
        MouseAt(ButtonState.Released, 120);
        field.Selected = false;
    }

    /// <summary>
    /// Mimics one poll in MyFuncs: the current mouse state becomes the previous and a new one is
    /// written at (at, at) with only the left button varying, so the controls see the change.
    /// </summary>
    private static void MouseAt(ButtonState left, int at)
    {
        FieldInfo previous = typeof(MyFuncs).GetField("preMS", BindingFlags.NonPublic | BindingFlags.Static);
        FieldInfo current = typeof(MyFuncs).GetField("ms", BindingFlags.NonPublic | BindingFlags.Static);
        previous.SetValue(null, current.GetValue(null));
        current.SetValue(null, new MouseState(at, at, 0, left, ButtonState.Released, ButtonState.Released, ButtonState.Released, ButtonState.Released));
    }

    [Fact]
    public void AnAnchoredFieldIsDrawnWithItsTextWhereItIsClicked()
    {
        _ = Window.Game;
        TextField field = new TextField
        {
            anchorHorizontal = UIElement.AnchorHorizontal.right,
            anchorVertical = UIElement.AnchorVertical.bottom,
            Scale = new Vector2(120, 80),
            Position = new Vector2(-700, -300),
            drawBorder = false,
            fillColor = Color.Yellow,
            Text = "88",
        };
        // Added to Game1's private UI list for one frame so it is drawn, then removed before the
        // checks.
        List<UIElement> ui = Window.Static<List<UIElement>>(typeof(Game1), "UI");
        ui.Add(field);
        Window.Frame();
        ui.Remove(field);
        Assert.True(field.Contains(field.TopLeft + field.Scale / 2));

        Color[] screen = new Color[1500 * 1000];
        Window.Game.GraphicsDevice.GetBackBufferData(screen);
        Rectangle box = field.ToRectangle();
        // The buffer is 1500 wide, so (x, y) is at y * 1500 + x; with no border, the pixel 2 in
        // from the corner shows the fill.
        Assert.Equal(field.fillColor, screen[(box.Top + 2) * 1500 + box.Left + 2]);
        bool textInBox = false;
        for (int y = box.Top; y < box.Bottom; y++)
            for (int x = box.Left; x < box.Right; x++)
                textInBox |= screen[y * 1500 + x] == field.textColor;
        Assert.True(textInBox);
    }

    [Fact]
    public void APathCreatureWithoutAPathOrWithOnePointStaysPut()
    {
        _ = Window.Game;
        Vector2[] body = { new(0, 0), new(60, 0), new(120, 0) };
        // No path and a one-point path both give the head nowhere to go, so Update must leave it
        // in place.
        foreach (PathCreature creature in new[] { new PathCreature(body), new PathCreature(body, new[] { new Vector2(50, 50) }) })
        {
            Vector2 head = creature.SegmentPosition(0);
            creature.Update();
            Assert.Equal(head, creature.SegmentPosition(0));
        }
    }
}
