/*
 * Drives the shared Game1 as a user would, with the Window helpers' cursor moves, xdotool presses,
 * held keys and typed text, then reads the game's and editor's private fields by reflection to
 * check each effect. Every test acts on the same game and the same creatures, so each starts by
 * deselecting or selecting, and several press a toggle twice so the creatures end as they began.
 * Creatures[1] has its segments and patterns edited; Creatures[2] is the path-following swimmer.
 */
using System.Linq;
using Fish.Patterns;
using Fish.UI;
using Microsoft.Xna.Framework;
using Xunit;

namespace Fish.Tests;

/// <summary>Jobs 2 to 8: the mouse and keys reach Game1 and the editor as in the running window.</summary>
public class EditorJobTests
{
    private static Creature Subject => Window.Creatures[0];

    /// <summary>
    /// Private editor fields read by name: renaming them in EditorMenu fails these tests at run
    /// time, not at compile time.
    /// </summary>
    private static int SegmentIndex => Window.Field<int>(Window.Editor, "segmentIndex");
    private static int PatternIndex => Window.Field<int>(Window.Editor, "patternIndex");

    /// <summary>
    /// Erases up to eight characters, types the text and commits with Return, so an old text longer
    /// than eight characters would not be fully cleared. Empty text is not typed, so Return commits
    /// an empty field, which the radius check expects to become 1.
    /// </summary>
    private static void Retype(string field, string text)
    {
        Window.Click(field);
        Window.Key(string.Join(" ", Enumerable.Repeat("BackSpace", 8)));
        if (text.Length > 0)
            Window.Type(text);
        Window.Key("Return");
    }

    private static void ShowSegments(Creature creature)
    {
        Window.Deselect();
        Window.Select(creature);
        Window.Click("segmentButton");
    }

    [Fact]
    public void DragMovesTheCreatureByItsSegmentKeepingItsLengthsAndSelectsIt()
    {
        Window.Deselect();
        Vector2 start = Subject.SegmentPosition(1);
        Window.Press(start);
        Vector2 end = start + new Vector2(40, 25);
        // Moving the cursor with the button still down, and running a frame before the release,
        // makes a drag; SetPosition takes whole pixels, so the position checks round to whole
        // numbers.
        Microsoft.Xna.Framework.Input.Mouse.SetPosition((int)end.X, (int)end.Y);
        Window.Frame();
        Window.Release();

        Assert.Equal(end.X, Subject.SegmentPosition(1).X, 0);
        Assert.Equal(end.Y, Subject.SegmentPosition(1).Y, 0);
        for (int i = 0; i < Subject.NumSegments - 1; i++)
            Assert.Equal(Subject.GetSegment(i).lengthToNext, Vector2.Distance(Subject.SegmentPosition(i), Subject.SegmentPosition(i + 1)), 2);
        Assert.True(Window.Editor.IsSelectedCreature(Subject));
    }

    [Fact]
    public void KeysChangeTheViewOfAllCreatures()
    {
        Window.Deselect();
        (string key, Creature.RenderMode mode)[] renders = { ("a", Creature.RenderMode.Linear), ("s", Creature.RenderMode.LinearPoints), ("f", Creature.RenderMode.SplinePoints), ("d", Creature.RenderMode.Spline) };
        foreach (var (key, mode) in renders)
        {
            Window.Key(key);
            Assert.All(Window.Creatures, c => Assert.Equal(mode, c.Render));
        }

        // With n samples, x gives every creature n + 5 and z brings it back to n.
        int samples = Subject.SplineSamples;
        Window.Key("x");
        Assert.All(Window.Creatures, c => Assert.Equal(samples + 5, c.SplineSamples));
        Window.Key("z");
        Assert.All(Window.Creatures, c => Assert.Equal(samples, c.SplineSamples));

        bool patterns = Subject.DoDrawPatterns, outline = Subject.DoDrawOutline, caching = Subject.savePatternTriangles;
        Window.Key("r o 2");
        Assert.All(Window.Creatures, c => Assert.Equal(!patterns, c.DoDrawPatterns));
        Assert.All(Window.Creatures, c => Assert.Equal(!outline, c.DoDrawOutline));
        Assert.All(Window.Creatures, c => Assert.Equal(!caching, c.savePatternTriangles));
        // Pressed again so the creatures end as they began, though only the patterns flag is
        // rechecked.
        Window.Key("r o 2");
        Assert.Equal(patterns, Subject.DoDrawPatterns);

        string[] flags = { "outlineSelected", "highlightSelectedSegments", "showUI" };
        bool[] before = flags.Select(f => Window.Field<bool>(Window.Game, f)).ToArray();
        Window.Key("i u h");
        Assert.Equal(before.Select(b => !b), flags.Select(f => Window.Field<bool>(Window.Game, f)));
        Window.Key("i u h");

        Window.Key("3");
        Assert.True(Game1.GetTimer("Full Cycle").doPrint);
        // 4 is pressed last, so the timer is left not printing.
        Window.Key("4");
        Assert.False(Game1.GetTimer("Full Cycle").doPrint);
    }

    [Fact]
    public void SelectingShowsTheSwayingVerticalPreviewAndEmptySpaceHidesIt()
    {
        Window.Deselect();
        Window.Select(Subject);
        Window.Frame();
        Assert.True(Window.Editor.visible);
        Creature preview = Window.Field<Creature>(Window.Editor, "displayCreature");
        Panel box = Window.Field<Panel>(Window.Editor, "creatureViewPanel");
        // The preview hangs vertically: y grows downwards, so its tail lies below its head, its
        // vertical length fits the panel's height and its head is inside the panel.
        Assert.True(preview.SegmentPosition(preview.NumSegments - 1).Y > preview.SegmentPosition(0).Y);
        Assert.True(preview.VerticalCreatureLength() <= box.Scale.Y);
        Assert.True(box.Bounds.Contains(preview.SegmentPosition(0)));
        // Ten frames later the head's x must differ: the preview sways.
        Vector2 head = preview.SegmentPosition(0);
        Window.Frame(10);
        Assert.NotEqual(head.X, preview.SegmentPosition(0).X);

        Window.Deselect();
        Window.Frame();
        Assert.False(Window.Editor.visible);
        Assert.Null(Window.Selected);
    }

    [Fact]
    public void SegmentsViewMovesInsertsRemovesAndEditsSegments()
    {
        Creature creature = Window.Creatures[1];
        ShowSegments(creature);
        int count = creature.NumSegments;

        // The cursor starts at 0, so leftArrow wraps to the last index, count - 1, and rightArrow
        // wraps back to 0.
        Window.Click("leftArrow");
        Assert.Equal(count - 1, SegmentIndex);
        Window.Click("rightArrow");
        Assert.Equal(0, SegmentIndex);
        Window.Click("rightPlus");
        Assert.Equal(count + 1, creature.NumSegments);
        Assert.Equal(1, SegmentIndex);
        Window.Click("leftPlus");
        Assert.Equal(count + 2, creature.NumSegments);
        Assert.Equal(1, SegmentIndex);
        // These minus clicks could remove every segment, but removal stops at three; the cursor is
        // left at 1, so one rightArrow reaches 2 and the next wraps to 0.
        for (int i = 0; i < count + 2; i++)
            Window.Click("minus");
        Assert.Equal(3, creature.NumSegments);
        Window.Click("rightArrow");
        Assert.Equal(2, SegmentIndex);
        Window.Click("rightArrow");
        Assert.Equal(0, SegmentIndex);

        Retype("radiusField", "42.5");
        Assert.Equal(42.5f, creature.GetSegment(SegmentIndex).radius);
        // 500 is held to 200, and the next segment moves so the real gap matches the new length to
        // one decimal place.
        Retype("lengthField", "500");
        Assert.Equal(200f, creature.GetSegment(SegmentIndex).lengthToNext);
        Assert.Equal(200f, Vector2.Distance(creature.SegmentPosition(SegmentIndex), creature.SegmentPosition(SegmentIndex + 1)), 1);
        Retype("radiusField", "");
        Assert.Equal(1f, creature.GetSegment(SegmentIndex).radius);
        Retype("radiusField", "30");
        // Typed without Return: clicking radiusPanel is expected to commit it too.
        Window.Click("lengthField");
        Window.Key("BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace");
        Window.Type("75");
        Window.Click("radiusPanel");
        Assert.Equal(75f, creature.GetSegment(SegmentIndex).lengthToNext);
    }

    [Fact]
    public void PatternsViewMovesCopiesRemovesAndReshapesPatterns()
    {
        Creature creature = Window.Creatures[1];
        ShowSegments(creature);
        Window.Click("patternButton");
        Assert.False(Window.Field<bool>(Window.Editor, "segmentView"));
        int count = creature.NumPatterns;

        Window.Click("leftArrow");
        Assert.Equal(count - 1, PatternIndex);
        Window.Click("rightArrow");
        Assert.Equal(0, PatternIndex);
        Assert.IsType<TrianglePattern>(creature.GetPattern(0));

        Window.Click("starButton");
        Assert.IsType<StarPattern>(creature.GetPattern(0));
        Retype("topCutoffField", "0.3");
        // A star's top cutoff shows as AdjustedSquareRadius; a triangle's bottom cutoff is stored
        // as bConDist.
        Assert.Equal(0.3f, ((StarPattern)creature.GetPattern(0)).AdjustedSquareRadius, 3);
        Window.Click("triangleButton");
        Assert.IsType<TrianglePattern>(creature.GetPattern(0));
        Retype("botCutoffField", "0.25");
        Assert.Equal(0.25f, ((TrianglePattern)creature.GetPattern(0)).bConDist);

        // rightPlus inserts a copy of the current pattern at index 1, so it keeps bConDist 0.25.
        Window.Click("rightPlus");
        Assert.Equal(count + 1, creature.NumPatterns);
        Assert.Equal(1, PatternIndex);
        Assert.Equal(0.25f, ((TrianglePattern)creature.GetPattern(1)).bConDist);
        // With count + 1 patterns, the last minus click meets an empty list, which stays at zero
        // with the cursor at 0; leftPlus then adds to the empty list.
        for (int i = 0; i < count + 2; i++)
            Window.Click("minus");
        Assert.Equal(0, creature.NumPatterns);
        Assert.Equal(0, PatternIndex);
        Window.Click("leftPlus");
        Assert.Equal(1, creature.NumPatterns);

        bool shown = creature.DoDrawPatterns;
        Window.Click("patternToggle");
        Assert.Equal(!shown, creature.DoDrawPatterns);
        Window.Click("patternToggle");
        Window.Click("segmentButton");
    }

    [Fact]
    public void LookControlsRecolourAndCycleViewsAndSpeedOnlyForThePathCreature()
    {
        ShowSegments(Subject);
        Retype("redField", "10");
        Retype("greenField", "300");
        Retype("blueField", "30");
        // The colour fields hold whole numbers up to 255, so 300 becomes 255.
        Assert.Equal(new Color(10, 255, 30), Subject.creatureColor);

        Creature.RenderMode render = Subject.Render;
        var seen = new System.Collections.Generic.HashSet<Creature.RenderMode>();
        for (int i = 0; i < 4; i++)
        {
            Window.Click("bodyViewButton");
            seen.Add(Subject.Render);
        }
        // Four distinct modes and a return to the start after four clicks mean the cycle is
        // exactly four long.
        Assert.Equal(4, seen.Count);
        Assert.Equal(render, Subject.Render);
        Window.Click("segViewButton");
        Assert.Equal(Creature.SegmentView.HeadTail, Subject.SegmentMode);
        Window.Click("segViewButton");
        Window.Click("segViewButton");
        Window.Click("segViewButton");
        Assert.Equal(Creature.SegmentView.None, Subject.SegmentMode);

        bool outline = Subject.DoDrawOutline;
        Window.Click("outlineButton");
        Assert.Equal(!outline, Subject.DoDrawOutline);
        Assert.Equal(!outline, Window.Field<Creature>(Window.Editor, "displayCreature").DoDrawOutline);
        Window.Click("outlineButton");

        // With creature 0 selected the speed field is not interactible; with the swimmer selected,
        // typing into it sets its speed.
        Assert.False(Window.Field<TextField>(Window.Editor, "speedField").interactible);
        PathCreature swimmer = (PathCreature)Window.Creatures[2];
        Window.Deselect();
        Window.Select(swimmer);
        Retype("speedField", "7");
        Assert.Equal(7f, swimmer.speed);
        Retype("speedField", "3");
    }

    [Fact]
    public void NewCreatureButtonAddsAndSelectsOneAndTheBinDeletesIt()
    {
        Window.Deselect();
        int count = Window.Creatures.Count;
        Window.Click("newCreatureButton");
        Assert.Equal(count + 1, Window.Creatures.Count);
        // The new creature is appended, so it is the last in the list.
        Creature added = Window.Creatures[^1];
        Assert.Equal(3, added.NumSegments);
        Assert.Same(added, Window.Selected);

        Window.Click("deleteButton");
        Assert.Equal(count, Window.Creatures.Count);
        Assert.DoesNotContain(added, Window.Creatures);
        Window.Frame();
        Assert.False(Window.Editor.visible);
    }
}
