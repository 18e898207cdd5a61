using System;
using System.Collections.Generic;
using System.Linq;
using Fish.Patterns;
using Fish.UI;
using Microsoft.Xna.Framework;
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
        for (int i = 0; i < spline.Segments; i++)
        {
            Assert.True(Vector2.Distance(Points[i], spline.CalculateSplinePoint(i, 0)) < 0.01f);
            Assert.True(Vector2.Distance(Points[i + 1], spline.CalculateSplinePoint(i, 1)) < 0.01f);
            if (i > 0)
                Assert.True(Vector2.Distance(spline.CalculateSplineDeriv(i - 1, 0.99999f), spline.CalculateSplineDeriv(i, 0.00001f)) < 0.1f);
        }
        Assert.Equal(Points[^1], spline.SamplePoint(1f));
        Assert.True(spline.Length >= Vector2.Distance(Points[0], Points[^1]));
    }

    [Fact]
    public void RadiusSplinePassesThroughEachSegmentsRadius()
    {
        Vector2[] radii = { new(0, 20), new(60, 35), new(110, 10), new(200, 25) };
        SingleSpline spline = new SingleSpline(radii);
        Assert.Equal(200f, spline.Length);
        for (int i = 0; i < spline.Segments; i++)
        {
            Assert.Equal(radii[i].Y, spline.CalculateSplinePoint(i, 0), 2);
            Assert.Equal(radii[i + 1].Y, spline.CalculateSplinePoint(i, 1), 2);
        }
        Assert.Equal(35f, spline.SamplePoint(60f / 200f), 2);
    }

    [Fact]
    public void MoveCreatureKeepsEachLengthAndOpensSharpBends()
    {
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

        Assert.Equal(patterns.Sum(p => p.points.Length), combined.Vertices.Count);
        Assert.Equal(patterns.Sum(p => p.triangles.Length), combined.Triangles.Count);
        Assert.True(combined.Vertices.Zip(combined.Vertices.Skip(1), (a, b) => a.Y <= b.Y).All(ordered => ordered));
        Assert.True(combined.Verify());

        // The star follows the first triangle, shifted down so its top meets the triangle's bottom.
        float shift = patterns[0].LowestY - patterns[1].HighestY;
        Vector2 starTop = patterns[1].points[patterns[1].triangles[48]] + Vector2.UnitY * shift;
        Assert.Contains(starTop, combined.Vertices);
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
        Assert.Equal(12.34f, field.GetValue(), 3);
        field.Text = "";
        field.MinValue = 5f;
        Assert.Equal("5", field.Text);

        TextField whole = new TextField { allowDecimal = false, MinValue = 0f, MaxValue = 255f, Text = "7.9" };
        whole.MaxValue = 255f;
        Assert.Equal("7", whole.Text);

        whole.Text = ".";
        Assert.Throws<Exception>(() => whole.GetValue());
        Assert.Throws<Exception>(() => whole.MaxValue = 255f);
    }
}
