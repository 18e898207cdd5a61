/*
 * Builds and runs the right-hand creature editor: CreateMenu lays out every control relative to
 * the main panel and the screen size, SetEvents wires the controls to handlers, and Update/Draw
 * run each frame. SelectCreature is the entry point: it stores the chosen creature and the segment
 * index, refreshes the text fields and rebuilds a scaled, vertical copy of the creature for the
 * preview box. Each handler edits the selected creature, then either copies the same change onto
 * the preview or rebuilds the preview from scratch, and then refreshes the fields from the
 * creature. A single flag, segmentView, chooses whether the shared index buttons and value rows
 * work on body segments or on patterns. When nothing is selected, the panel hides and only the
 * new-creature button stays live.
 */
using System.Linq;
using System;
using Microsoft.Xna.Framework;
using Fish.Patterns;

namespace Fish.UI;

/// <summary>
/// Menu holding one editor; the selected creature is the editor's single source of truth and the
/// preview is always a separate copy of it.
/// </summary>
internal class EditorMenu : Menu
{
    /// <summary>
    /// Created lazily on first access to Instance and then reused for the life of the program.
    /// </summary>
    private static EditorMenu instance;
    public static EditorMenu Instance
    {
        get
        {
            if (instance == null)
                instance = new EditorMenu();
            return instance;
        }
    }
    /// <summary>
    /// The creature being edited; null means the editor is hidden and every control is disabled by
    /// DefaultText.
    /// </summary>
    private Creature selectedCreature;
    /// <summary>
    /// Scaled, verticalized copy shown in the preview box; changes to selectedCreature reach it
    /// only through RedoDisplayCreature or by being set on both objects.
    /// </summary>
    private Creature displayCreature;
    /// <summary>
    /// Top-centre of the preview panel, set in CreateMenu; the preview's head is placed relative to
    /// this point.
    /// </summary>
    private Vector2 displayCreaturePosition;
    /// <summary>
    /// Fraction of the preview panel's height the preview creature is scaled to fill; the rest is
    /// split equally above and below it in Update.
    /// </summary>
    private readonly float displayViewPercentage = 0.9f;
    private Panel panel;
    private Panel creatureViewPanel;
    /// <summary>
    /// True while the shared controls edit segments, false while they edit patterns; starts true to
    /// match segmentButton being toggled in SetEvents.
    /// </summary>
    private bool segmentView = true;
    private SpriteButton patternToggle;
    private SpriteButton deleteButton;
    private Button segmentButton;
    private Button patternButton;
    private Panel radiusPanel;
    private TextField radiusField;
    private Panel lengthPanel;
    private TextField lengthField;
    private Panel topCutoffPanel;
    private TextField topCutoffField;
    private Panel botCutoffPanel;
    private TextField botCutoffField;
    private Panel patternSidePanel;
    private SpriteButton triangleButton;
    private SpriteButton starButton;
    /// <summary>
    /// Separate cursors for segments and patterns, so switching views keeps each position.
    /// </summary>
    private int segmentIndex;
    private int patternIndex;
    private Button leftPlus;
    private Button rightPlus;
    private Button leftArrow;
    private Button rightArrow;
    private SpriteButton indexIndicator;
    private Button minus;
    private TextField speedField;
    private TextField redField;
    private TextField greenField;
    private TextField blueField;
    private Button bodyViewButton;
    private Button segViewButton;
    private Button outlineButton;
    private SpriteButton newCreatureButton;

    /// <summary>
    /// Dereferences every control, so CreateMenu must already have built them when this runs.
    /// </summary>
    protected override void SetEvents()
    {
        // Initiate events
        segmentButton.Toggled = true;
        // Text fields commit their value through OnDeselect, so an edit takes effect when the
        // field loses focus rather than on each keystroke.
        segmentButton.OnClick += SegmentButton_OnClick;
        patternButton.OnClick += PatternButton_OnClick;
        radiusField.OnDeselect += RadiusField_OnDeselect;
        lengthField.OnDeselect += LengthField_OnDeselect;
        // Starts toggled; SelectText later syncs it with the selected creature's DoDrawPatterns.
        patternToggle.Toggled = true;
        patternToggle.OnClick += PatternToggle_OnClick;
        topCutoffField.OnDeselect += TopCutoffField_OnDeselect;
        botCutoffField.OnDeselect += BotCutoffField_OnDeselect;
        leftPlus.OnClick += LeftPlus_OnClick;
        leftArrow.OnClick += LeftArrow_OnClick;
        rightArrow.OnClick += RightArrow_OnClick;
        rightPlus.OnClick += RightPlus_OnClick;
        minus.OnClick += Minus_OnClick;
        speedField.OnDeselect += SpeedField_OnDeselect;
        redField.OnDeselect += RedField_OnDeselect;
        greenField.OnDeselect += GreenField_OnDeselect;
        blueField.OnDeselect += BlueField_OnDeselect;
        bodyViewButton.OnClick += BodyViewButton_OnClick;
        segViewButton.OnClick += SegViewButton_OnClick;
        outlineButton.OnClick += OutlineButton_OnClick;
        triangleButton.OnClick += TriangleButton_OnClick;
        starButton.OnClick += StarButton_OnClick;
        newCreatureButton.OnClick += NewCreatureButton_OnClick;
        deleteButton.OnClick += DeleteButton_OnClick;
    }

    /// <summary>
    /// Shows the editor only while a creature is selected and sways the preview side to side;
    /// otherwise only the new-creature button is updated so it can still be clicked.
    /// </summary>
    public override void Update()
    {
        Game1.StartTimer("EditorUpdate");
        visible = selectedCreature != null;
        if (visible)
        {
            base.Update();
            if (displayCreature != null)
            {
                // Sway amplitude is a fifth of the space the widest segment leaves across the
                // panel: with a panel 200 wide and a max radius of 20, the head swings up to ±36.
                float movement = (creatureViewPanel.Scale.X - displayCreature.MaxRadius()) / 5f;
                // Top margin equal to half the unused 10% of height: for a creature 270 long, 270
                // × 0.1 / 2 = 13.5.
                float verticalBuffer = displayCreature.VerticalCreatureLength() * (1f - displayViewPercentage) / 2f;

                // Necessary movements for vertical display creature
                Vector2 additional = new Vector2(MathF.Sin(Game1.GameSeconds * 2) * movement, -6f);
                // Head target is the panel's top-centre plus the sway, pushed down by the head
                // radius and the margin so the head's top edge sits inside the box; the extra -6
                // lifts the target for this move only.
                displayCreature.MoveCreature(displayCreaturePosition + additional + Vector2.UnitY * (displayCreature.GetSegment(0).radius + verticalBuffer), 0);
                // Only the vertical part of the offset is undone; the horizontal sway has to stay.
                additional.X = 0;
                // Shifting the whole body back down by 6 cancels the lift, so the head's net
                // height is unchanged while the move itself still pulled upward.
                displayCreature.ShiftCreature(-additional);
            }
        }
        else
        {
            newCreatureButton.Update();
        }
        Game1.StopTimer("EditorUpdate");
    }

    /// <summary>
    /// Swaps which value rows are visible before base.Draw, because the segment rows and the
    /// pattern rows occupy the same screen positions.
    /// </summary>
    public override void Draw()
    {
        Game1.StartTimer("EditorDraw");
        if (visible)
        {
            if (segmentView)
            {
                radiusPanel.visible = true;
                radiusField.visible = true;
                lengthPanel.visible = true;
                lengthField.visible = true;
                topCutoffPanel.visible = false;
                topCutoffField.visible = false;
                botCutoffPanel.visible = false;
                botCutoffField.visible = false;
                patternSidePanel.visible = false;
                triangleButton.visible = false;
                starButton.visible = false;
            }
            else
            {
                radiusPanel.visible = false;
                radiusField.visible = false;
                lengthPanel.visible = false;
                lengthField.visible = false;
                topCutoffPanel.visible = true;
                topCutoffField.visible = true;
                botCutoffPanel.visible = true;
                botCutoffField.visible = true;
                patternSidePanel.visible = true;
                triangleButton.visible = true;
                starButton.visible = true;
            }
            base.Draw();
            // Draws the preview after the panel so it appears on top of the black preview box.
            if (displayCreature != null)
            {
                displayCreature.Draw();
                // Highlights the current segment only when outlines are on and the segment view is
                // active.
                if (displayCreature.DoDrawOutline && segmentView)
                {
                    displayCreature.HighlightSegment(segmentIndex);
                }
            }
        }
        else
        {
            newCreatureButton.Draw();
        }
        Game1.StopTimer("EditorDraw");
    }

    /// <summary>
    /// Three cases: a different creature (or null) resets the pattern cursor and rebuilds
    /// everything; the same creature with a new index only moves the segment cursor and refreshes
    /// the text; the same creature with the same index does nothing.
    /// </summary>
    public void SelectCreature(Creature c, int index)
    {
        // ReferenceEquals compares identity, so a second creature that is equal by value still
        // counts as a new selection.
        if (!ReferenceEquals(c, selectedCreature))
        {
            selectedCreature = c;
            // Set before SelectText, because UpdateTextOnChange reads the segment at this index.
            segmentIndex = index;
            patternIndex = 0;
            if (c == null)
            {
                // Deselection clears the preview and brings back the new-creature button; Update
                // then hides the panel because selectedCreature is null.
                DefaultText();
                displayCreature = null;
                newCreatureButton.visible = true;
            }
            else
            {
                SelectText();
                RedoDisplayCreature(c);
                newCreatureButton.visible = false;
            }
        }
        else if (c != null && segmentIndex != index)
        {
            segmentIndex = index;
            SelectText();
            newCreatureButton.visible = false;
        }
    }

    /// <summary>
    /// Calls Equals on the argument, so c must not be null; a null selection simply returns false.
    /// </summary>
    public bool IsSelectedCreature(Creature c)
    {
        return c.Equals(selectedCreature);
    }

    /// <summary>
    /// Rebuilds the preview from a fresh copy so it reflects every structural edit (segments,
    /// patterns, lengths, radii).
    /// </summary>
    private void RedoDisplayCreature(Creature c)
    {
        displayCreature = new Creature(c);
        float verticalCreatureLength = displayCreature.VerticalCreatureLength();
        // Scales the copy so its vertical length becomes 90% of the panel height: with a panel 300
        // high and a creature 540 long, the factor is 0.9 × 300 / 540 = 0.5, giving a length of
        // 270.
        displayCreature.ScaleCreature(displayViewPercentage * creatureViewPanel.Scale.Y / verticalCreatureLength);

        // Necessary movements for vertical display Creature
        displayCreature.MoveCreature(displayCreaturePosition, 0);
        // Places the copy at the panel's top-centre first, then straightens it vertically; Update
        // keeps it in place on each frame after this.
        displayCreature.Verticalize();
    }

    /// <summary>
    /// The single indicator shows whichever cursor the current view uses.
    /// </summary>
    private void UpdateIndexIndicator()
    {
        if (segmentView)
        {
            indexIndicator.Text = segmentIndex.ToString();
        }
        else
        {
            indexIndicator.Text = patternIndex.ToString();
        }
    }

    private void NewCreatureButton_OnClick(UIElement element)
    {
        // Three evenly spaced points on a diagonal give the new creature a straight starting body.
        Vector2[] controlPoints = {
            new Vector2(100, 100),
            new Vector2(200, 200),
            new Vector2(300, 300),
        };
        Creature c = new Creature(controlPoints);
        Game1.AddCreature(c);
        // Selecting the new creature at segment 0 hides the new-creature button and fills the
        // panel with its values.
        SelectCreature(c, 0);
    }

    private void DeleteButton_OnClick(UIElement element)
    {
        // Deselecting right after removal hides the editor and restores the new-creature button.
        Game1.RemoveCreature(selectedCreature);
        SelectCreature(null, 0);
    }

    private void PatternToggle_OnClick(UIElement element)
    {
        patternToggle.Toggled = !patternToggle.Toggled;
        // The preview is a copy, so it is rebuilt to pick up the new pattern setting.
        selectedCreature.DoDrawPatterns = !selectedCreature.DoDrawPatterns;
        RedoDisplayCreature(selectedCreature);
    }

    private void StarButton_OnClick(UIElement element)
    {
        // Acts only if star is not already chosen and a pattern exists, so clicking the active
        // type never replaces a pattern with a default one.
        if (!starButton.Toggled && selectedCreature.NumPatterns > 0)
        {
            starButton.Toggled = true;
            triangleButton.Toggled = false;
            selectedCreature.SetPattern(patternIndex, new StarPattern());
            RedoDisplayCreature(selectedCreature);
            // Refreshing the text relabels the two cutoff rows for the new pattern type.
            UpdateTextOnChange();
        }
    }

    private void TriangleButton_OnClick(UIElement element)
    {
        // Same guard as the star button: no effect if triangle is already active or the creature
        // has no patterns.
        if (!triangleButton.Toggled && selectedCreature.NumPatterns > 0)
        {
            triangleButton.Toggled = true;
            starButton.Toggled = false;
            selectedCreature.SetPattern(patternIndex, new TrianglePattern());
            RedoDisplayCreature(selectedCreature);
            UpdateTextOnChange();
        }
    }

    private void OutlineButton_OnClick(UIElement element)
    {
        // The button's toggle state is the stored value; the label mirrors it as Yes/No.
        outlineButton.Toggled = !outlineButton.Toggled;
        outlineButton.Text = outlineButton.Toggled ? "Yes" : "No";
        // Set on the preview directly as well, since Draw reads DoDrawOutline from the preview.
        selectedCreature.DoDrawOutline = outlineButton.Toggled;
        displayCreature.DoDrawOutline = selectedCreature.DoDrawOutline;
    }

    /// <summary>
    /// Replaces the current pattern with a new one built from the edited value, since the pattern
    /// is rebuilt rather than changed in place.
    /// </summary>
    private void BotCutoffField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        Pattern p = selectedCreature.GetPattern(patternIndex);
        if (p is TrianglePattern tp)
        {
            // Triangle: keeps the top connection, top height and bottom connection, and changes
            // only the bottom distance.
            p = new TrianglePattern(tp.topConnection, tp.tConHeight, tp.botConnection, botCutoffField.GetValue());
            selectedCreature.SetPattern(patternIndex, p);
        }
        else if (p is StarPattern)
        {
            // Star: the bottom field is inverted before being passed, so a typed 0.3 builds
            // StarPattern(0.7); the fields are then refreshed to show the values the new star
            // reports.
            p = new StarPattern(1f - botCutoffField.GetValue());
            selectedCreature.SetPattern(patternIndex, p);
            UpdateTextOnChange();
        }
        // Runs even when there is no pattern at the cursor, so the preview is rebuilt in every
        // case.
        RedoDisplayCreature(selectedCreature);
    }

    private void TopCutoffField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        Pattern p = selectedCreature.GetPattern(patternIndex);
        if (p is TrianglePattern tp)
        {
            // Triangle: only the top-connection height is replaced; the other three values come
            // from the old pattern.
            p = new TrianglePattern(tp.topConnection, topCutoffField.GetValue(), tp.botConnection, tp.bConDist);
            selectedCreature.SetPattern(patternIndex, p);
        }
        else if (p is StarPattern)
        {
            // Star: the top field's value is passed to the constructor unchanged, unlike the
            // inverted bottom field.
            p = new StarPattern(topCutoffField.GetValue());
            selectedCreature.SetPattern(patternIndex, p);
            UpdateTextOnChange();
        }
        RedoDisplayCreature(selectedCreature);
    }

    /// <summary>
    /// Steps SegmentMode through the enum and wraps back to None after the last value: with three
    /// values, 0 → 1 → 2 → 0.
    /// </summary>
    private void SegViewButton_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if ((int)selectedCreature.SegmentMode < Enum.GetValues(typeof(Creature.SegmentView)).Length - 1)
            selectedCreature.SegmentMode++;
        else selectedCreature.SegmentMode = Creature.SegmentView.None;

        // Set on the preview directly instead of rebuilding, since only the display mode changes.
        displayCreature.SegmentMode = selectedCreature.SegmentMode;
        segViewButton.Text = Enum.GetName(selectedCreature.SegmentMode);
    }

    /// <summary>
    /// Cycles RenderMode the same way as the segment view, wrapping back to Linear after the last
    /// value.
    /// </summary>
    private void BodyViewButton_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if ((int)selectedCreature.Render < Enum.GetValues(typeof(Creature.RenderMode)).Length - 1)
            selectedCreature.Render++;
        else selectedCreature.Render = Creature.RenderMode.Linear;

        displayCreature.Render = selectedCreature.Render;
        bodyViewButton.Text = Enum.GetName(selectedCreature.Render);
    }

    /// <summary>
    /// The field accepts whole numbers 0–255, so the cast to byte keeps the typed value; the colour
    /// is set on both the creature and the preview, with no rebuild.
    /// </summary>
    private void BlueField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        selectedCreature.creatureColor.B = (byte)blueField.GetValue();
        displayCreature.creatureColor.B = (byte)blueField.GetValue();
    }

    private void GreenField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        selectedCreature.creatureColor.G = (byte)greenField.GetValue();
        displayCreature.creatureColor.G = (byte)greenField.GetValue();
    }

    private void RedField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        selectedCreature.creatureColor.R = (byte)redField.GetValue();
        displayCreature.creatureColor.R = (byte)redField.GetValue();
    }

    /// <summary>
    /// Speed exists only on PathCreature; for other creatures the edit is ignored, and SelectText
    /// disables this field for them.
    /// </summary>
    private void SpeedField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        if (selectedCreature is PathCreature c)
        {
            c.speed = speedField.GetValue();
        }
    }

    /// <summary>
    /// Removes the item at the active cursor and pulls the cursor back if it now points past the
    /// end.
    /// </summary>
    private void Minus_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if (segmentView)
        {
            selectedCreature.RemoveSegment(segmentIndex);
            // Example: with four segments and the cursor on index 3, removal leaves three
            // segments, so the cursor moves to 2.
            if (segmentIndex > selectedCreature.NumSegments - 1)
            {
                segmentIndex--;
            }
        }
        else
        {
            if (selectedCreature.NumPatterns > 0)
            {
                selectedCreature.RemovePattern(patternIndex);
                // The extra check keeps the pattern cursor at 0 rather than going negative after
                // the last pattern is removed.
                if (patternIndex > selectedCreature.NumPatterns - 1 && patternIndex > 0)
                {
                    patternIndex--;
                }
                // After removal, a different pattern sits under the cursor, so the star/triangle
                // toggles are synced again.
                UpdateSelectedPattern();
            }
        }
        RedoDisplayCreature(selectedCreature);
        UpdateIndexIndicator();
        UpdateTextOnChange();
    }

    /// <summary>
    /// Moves the active cursor forward and wraps to 0 past the last segment or pattern.
    /// </summary>
    private void RightArrow_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if (segmentView)
        {
            if (segmentIndex < selectedCreature.NumSegments - 1) segmentIndex++;
            else segmentIndex = 0;
        }
        else
        {
            if (patternIndex < selectedCreature.NumPatterns - 1) patternIndex++;
            else patternIndex = 0;
        }
        // Syncs the pattern-type buttons even in segment view, so they always match the pattern
        // cursor.
        UpdateSelectedPattern();
        UpdateIndexIndicator();
        UpdateTextOnChange();
    }

    /// <summary>
    /// Moves the active cursor back and wraps to the last item; Math.Max keeps it at 0 when the
    /// count is 0.
    /// </summary>
    private void LeftArrow_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if (segmentView)
        {
            if (segmentIndex > 0) segmentIndex--;
            else segmentIndex = Math.Max(selectedCreature.NumSegments - 1, 0);
        }
        else
        {
            if (patternIndex > 0) patternIndex--;
            else patternIndex = Math.Max(selectedCreature.NumPatterns - 1, 0);
        }
        UpdateSelectedPattern();
        UpdateIndexIndicator();
        UpdateTextOnChange();
    }

    /// <summary>
    /// Inserts a new item after the cursor and moves the cursor onto it.
    /// </summary>
    private void RightPlus_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if (segmentView)
        {
            CreatureSegment seg = selectedCreature.GetSegment(segmentIndex);
            Vector2 dir;
            // The new segment is set one unit from the current one: toward the next segment, or
            // past the tail (away from the previous segment) when the current segment is last.
            if (segmentIndex != selectedCreature.NumSegments - 1)
                dir = selectedCreature.SegmentPosition(segmentIndex + 1) - seg.position;
            else dir = seg.position - selectedCreature.SegmentPosition(segmentIndex - 1);
            // Normalizing makes the offset exactly one unit long whatever the spacing between the
            // segments.
            dir.Normalize();
            // The new segment copies the current segment's radius and length-to-next, so the body
            // shape near it is unchanged.
            selectedCreature.InsertSegment(segmentIndex + 1, seg.position + dir, seg.radius, seg.lengthToNext);
            segmentIndex++;
        }
        else
        {
            if (selectedCreature.NumPatterns > 0)
            {
                // Duplicates the current pattern into the next slot, so the new pattern starts
                // with the same type and values.
                selectedCreature.InsertPattern(patternIndex + 1, selectedCreature.GetPattern(patternIndex).CopyPattern());
                patternIndex++;
            }
            else
            {
                // With no patterns, a triangle is added and becomes index 0.
                selectedCreature.AddPattern(new TrianglePattern(0, 0));
                patternIndex = 0;
            }
            UpdateSelectedPattern();
        }
        UpdateIndexIndicator();
        RedoDisplayCreature(selectedCreature);
    }

    /// <summary>
    /// Inserts a new item at the cursor's position; the cursor value stays the same, so it now
    /// points at the inserted copy and the original moves up by one.
    /// </summary>
    private void LeftPlus_OnClick(UIElement element)
    {
        if (selectedCreature == null) return;
        if (segmentView)
        {
            CreatureSegment c = selectedCreature.GetSegment(segmentIndex);
            Vector2 dir;
            // The new segment is placed one unit toward the previous segment, or ahead of the head
            // (away from segment 1) when the cursor is on the head.
            if (segmentIndex != 0) // Add segment behind
                dir = selectedCreature.SegmentPosition(segmentIndex - 1) - c.position;
            else dir = c.position - selectedCreature.SegmentPosition(segmentIndex + 1);

            dir.Normalize();
            // Inserting at segmentIndex (not +1) puts the copy in front of the current segment.
            selectedCreature.InsertSegment(segmentIndex, c.position + dir, c.radius, c.lengthToNext);
        }
        else
        {
            if (selectedCreature.NumPatterns > 0)
                selectedCreature.InsertPattern(patternIndex, selectedCreature.GetPattern(patternIndex).CopyPattern());
            else
                selectedCreature.AddPattern(new TrianglePattern());
            UpdateSelectedPattern();
        }
        RedoDisplayCreature(selectedCreature);
    }

    /// <summary>
    /// A changed segment spacing needs the total length and the radius spline recomputed before the
    /// body is laid out again.
    /// </summary>
    private void LengthField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        selectedCreature.GetSegment(segmentIndex).lengthToNext = lengthField.GetValue();
        selectedCreature.CalculateCreatureLength();
        selectedCreature.ConstructRadiiSpline();
        // Moves the creature to its own head position, so the head stays put while MoveCreature
        // runs over the body with the new length.
        selectedCreature.MoveCreature(selectedCreature.SegmentPosition(0), 0);
        RedoDisplayCreature(selectedCreature);
    }

    /// <summary>
    /// Radius does not affect length, so only the spline is rebuilt and the creature is not moved.
    /// </summary>
    private void RadiusField_OnDeselect(UIElement element)
    {
        if (selectedCreature == null) return;
        selectedCreature.GetSegment(segmentIndex).radius = radiusField.GetValue();
        selectedCreature.ConstructRadiiSpline();
        RedoDisplayCreature(selectedCreature);
    }

    /// <summary>
    /// Switching views deselects and disables the hidden rows' fields, so typing cannot continue
    /// into a field that is no longer visible.
    /// </summary>
    private void SegmentButton_OnClick(UIElement element)
    {
        if (!segmentView)
        {
            segmentView = true;
            segmentButton.Toggled = true;
            patternButton.Toggled = false;
			// The indicator is refreshed only with a selection, since it shows a cursor into the
			// selected creature.
			if (selectedCreature != null) UpdateIndexIndicator();
			radiusField.interactible = true;
            lengthField.interactible = true;
            topCutoffField.interactible = false;
            botCutoffField.interactible = false;
            topCutoffField.Selected = false;
            botCutoffField.Selected = false;
        }
        UpdateTextOnChange();
    }

    /// <summary>
    /// Mirror of the segment switch: the radius and length fields are deselected and disabled, and
    /// the cutoff fields become editable.
    /// </summary>
    private void PatternButton_OnClick(UIElement element)
    {
        if (segmentView)
        {
            segmentView = false;
            segmentButton.Toggled = false;
            patternButton.Toggled = true;
			if (selectedCreature != null) UpdateIndexIndicator();
			radiusField.interactible = false;
            lengthField.interactible = false;
            radiusField.Selected = false;
            lengthField.Selected = false;
            topCutoffField.interactible = true;
            botCutoffField.interactible = true;
        }
        UpdateTextOnChange();
    }

    /// <summary>
    /// The pattern side panel lies outside the main panel, to its left, so it counts as part of the
    /// menu only while it is shown.
    /// </summary>
    public override bool Contains(Vector2 pos)
    {
        return panel.Contains(pos) || (patternSidePanel.visible && patternSidePanel.Contains(pos));
    }

    /// <summary>
    /// No-selection state: placeholder text everywhere and every element deselected and disabled,
    /// except the new-creature button.
    /// </summary>
    private void DefaultText()
    {
        radiusField.Text = "...";
        lengthField.Text = "...";
        indexIndicator.Text = "";
        speedField.Text = "...";
        redField.Text = "";
        greenField.Text = "";
        blueField.Text = "";
        bodyViewButton.Text = "...";
        segViewButton.Text = "...";
        foreach (var e in elements)
        {
            e.Selected = false;
            e.interactible = false;
        }
        newCreatureButton.interactible = true;
        // With no selection, this clears both pattern-type toggles.
        UpdateSelectedPattern();
    }

    /// <summary>
    /// Fills the fields from the selection first, then enables controls.
    /// </summary>
    private void SelectText()
    {
        UpdateTextOnChange();
        UpdateSelectedPattern();
        // Enables everything before the per-view block, which then disables the hidden rows again;
        // reversing the order would leave them editable.
        foreach (var e in elements)
        {
            e.interactible = true;
        }
        newCreatureButton.interactible = false;
        if (segmentView)
        {
            radiusField.interactible = true;
            lengthField.interactible = true;
            topCutoffField.interactible = false;
            botCutoffField.interactible = false;
        }
        else
        {
            radiusField.interactible = false;
            lengthField.interactible = false;
            topCutoffField.interactible = true;
            botCutoffField.interactible = true;
        }
        // Speed is editable only for path-following creatures.
        speedField.interactible = selectedCreature is PathCreature;
        patternToggle.Toggled = selectedCreature.DoDrawPatterns;
    }

    /// <summary>
    /// Copies the selected creature's values into every field; selectedCreature must not be null.
    /// </summary>
    private void UpdateTextOnChange()
    {
        if (segmentView)
        {
            // The segment view shows only the segment under the cursor.
            CreatureSegment seg = selectedCreature.GetSegment(segmentIndex);
            radiusField.Text = seg.radius.ToString();
            lengthField.Text = seg.lengthToNext.ToString();
        }
        else
        {
            if (selectedCreature.NumPatterns > 0)
            {
                Pattern p = selectedCreature.GetPattern(patternIndex);
                if (p is TrianglePattern pt)
                {
                    // The row labels depend on the pattern type, because the same two fields edit
                    // different values for triangles and stars.
                    topCutoffPanel.Text = "Top Cutoff:";
                    topCutoffField.Text = pt.tConHeight.ToString();
                    botCutoffPanel.Text = "Bot Cutoff:";
                    botCutoffField.Text = pt.bConDist.ToString();
                }
                else if (p is StarPattern sp)
                {
                    topCutoffPanel.Text = "Square rad:";
                    // The star shows its adjusted values, which are what the constructor calls in
                    // the cutoff handlers produce.
                    topCutoffField.Text = sp.AdjustedSquareRadius.ToString();
                    botCutoffPanel.Text = "Tri height:";
                    botCutoffField.Text = sp.AdjustedTriHeight.ToString();
                }
            }
            else
            {
                // Blank fields when there is no pattern to edit.
                topCutoffField.Text = "";
                botCutoffField.Text = "";
            }
        }
        if (selectedCreature is PathCreature c)
        {
            speedField.Text = c.speed.ToString();
        }
        else
        {
            speedField.Text = "";
        }
        redField.Text = selectedCreature.creatureColor.R.ToString();
        greenField.Text = selectedCreature.creatureColor.G.ToString();
        blueField.Text = selectedCreature.creatureColor.B.ToString();
        bodyViewButton.Text = Enum.GetName(selectedCreature.Render);
        segViewButton.Text = Enum.GetName(selectedCreature.SegmentMode);
        // Re-syncs the outline button's label and toggle from the creature, since a new selection
        // can have a different setting.
        outlineButton.Text = selectedCreature.DoDrawOutline ? "Yes" : "No";
        outlineButton.Toggled = selectedCreature.DoDrawOutline;
        UpdateIndexIndicator();
    }

    /// <summary>
    /// Keeps exactly one pattern-type button toggled to match the pattern under the cursor, or
    /// neither when there is no selection or no pattern.
    /// </summary>
    private void UpdateSelectedPattern()
    {
        if (selectedCreature != null && selectedCreature.NumPatterns > 0)
        {
            Pattern p = selectedCreature.GetPattern(patternIndex);
            if (p is TrianglePattern)
            {
                triangleButton.Toggled = true;
                starButton.Toggled = false;
            }
            else if (p is StarPattern)
            {
                starButton.Toggled = true;
                triangleButton.Toggled = false;
            }
        }
        else
        {
            triangleButton.Toggled = false;
            starButton.Toggled = false;
        }
    }

    /// <summary>
    /// Clears the element list first so rebuilding does not duplicate controls, then lays out each
    /// control relative to the main panel and the controls above it.
    /// </summary>
    protected override void CreateMenu()
    {
        elements.Clear();

        float menuWidthFactor = 0.275f;
        float menuHeightFactor = 0.95f;
        // A gap of 2.5% of screen width (32 on a 1280-wide screen) offsets the panel from the
        // right edge; it also spaces the side panel and the new-creature button.
        float buffer = Game1.ScreenWidth * (1f - menuHeightFactor) / 2f;
        panel = new Panel
        {
            anchorHorizontal = UIElement.AnchorHorizontal.right,
            anchorVertical = UIElement.AnchorVertical.middle,
            Scale = new Vector2(Game1.ScreenWidth * menuWidthFactor, Game1.ScreenHeight * menuHeightFactor),
            Position = new Vector2(-buffer, 0),
        };
        elements.Add(panel);

        // Creature view panel
        float cvpWidthFactor = 0.8f;
        // The width left over beside the preview box; half of it is used as both the left inset
        // and the top inset.
        float cvpsideBuffer = (1 - cvpWidthFactor) * panel.Scale.X;
        float cvpHeightFactor = 0.3f;
        Panel cvp = new Panel
        {
            Scale = new Vector2(panel.Scale.X * cvpWidthFactor, panel.Scale.Y * cvpHeightFactor),
            Position = new Vector2(panel.Left + cvpsideBuffer / 2, panel.Top + cvpsideBuffer / 2),
            fillColor = Color.Black,
            borderColor = Color.Orange
        };
        creatureViewPanel = cvp;
        elements.Add(cvp);
        // Preview anchor at the top-centre of the box; Update and RedoDisplayCreature place the
        // creature's head relative to it.
        displayCreaturePosition = cvp.TopLeft + cvp.Scale.X * Vector2.UnitX / 2f;

        // Pattern toggle button
        float ptFactor = 0.2f, ptsideBuffer = 0.02f;
        // Square button at the box's top-left corner: inset 2% and sized 20% of the box width.
        patternToggle = new SpriteButton(Game1.hiddenIcon, Game1.visibleIcon)
        {
            Position = cvp.Position + (Vector2.One * cvp.Scale.X * ptsideBuffer),
            Scale = Vector2.One * cvp.Scale.X * ptFactor,
            drawBorder = false,
            drawFill = false,
            borderColor = Color.Red,
        };
        elements.Add(patternToggle);

        // Delete creature button
        deleteButton = new SpriteButton(Game1.trashIcon)
        {
            Scale = Vector2.One * cvp.Scale.X * ptFactor,
            Position = new Vector2(cvp.Right - cvp.Scale.X * ptsideBuffer - cvp.Scale.X * ptFactor, cvp.Top + cvp.Scale.X * ptsideBuffer),
            drawBorder = false,
            drawFill = false,
            spriteColor = Color.Red,
            spriteScale = 0.85f,
        };
        elements.Add(deleteButton);

        // Mode switch buttons
        float buttonVerDistFactor = 0.025f;
        float buttonWidthFactor = 0.375f;
        float buttonHeightFactor = 0.05f;

        // The two mode buttons are each 37.5% of the panel width, one aligned to the left edge and
        // one to the right edge of the preview box.
        segmentButton = new Button
        {
            toggleButton = true,
            Scale = new Vector2(panel.Scale.X * buttonWidthFactor, panel.Scale.Y * buttonHeightFactor),
            Position = new Vector2(cvp.Left, cvp.Bottom + panel.Scale.Y * buttonVerDistFactor),
            Text = "Segments",
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont
        };
        elements.Add(segmentButton);

        patternButton = new Button
        {
            toggleButton = true,
            Scale = new Vector2(panel.Scale.X * buttonWidthFactor, panel.Scale.Y * buttonHeightFactor),
            Position = new Vector2(cvp.Right - panel.Scale.X * buttonWidthFactor, cvp.Bottom + panel.Scale.Y * buttonVerDistFactor),
            Text = "Patterns",
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont
        };
        elements.Add(patternButton);

        // Segment values
        float separatedElementWidthFactor = 0.4f;
        float separatedElementHeightFactor = 0.05f;
        float separatedElementVerDistFactor = 0.025f;

        // Segment rows: a label panel followed by a same-sized field directly to its right.
        radiusPanel = new Panel
        {
            Scale = new Vector2(panel.Scale.X * separatedElementWidthFactor, panel.Scale.Y * separatedElementHeightFactor),
            Position = new Vector2(cvp.Left, segmentButton.Bottom + panel.Scale.Y * separatedElementVerDistFactor),
            drawBorder = false,
            drawFill = false,
            Text = "Radius:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.mediumFont,
        };
        elements.Add(radiusPanel);

        radiusField = new TextField
        {
            Scale = radiusPanel.Scale,
            Position = new Vector2(radiusPanel.Right, radiusPanel.Top),
            font = Game1.mediumFont,
            textType = UIElement.TextType.numeric,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            MinValue = 1f,
            MaxValue = 100f,
        };
        elements.Add(radiusField);

        lengthPanel = new Panel
        {
            Scale = new Vector2(panel.Scale.X * separatedElementWidthFactor, panel.Scale.Y * separatedElementHeightFactor),
            Position = new Vector2(cvp.Left, radiusPanel.Bottom),
            drawBorder = false,
            drawFill = false,
            Text = "Length:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.mediumFont,
        };
        elements.Add(lengthPanel);

        lengthField = new TextField
        {
            Scale = lengthPanel.Scale,
            Position = new Vector2(lengthPanel.Right, lengthPanel.Top),
            font = Game1.mediumFont,
            textType = UIElement.TextType.numeric,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            MinValue = 1f,
            MaxValue = 200f,
        };
        elements.Add(lengthField);

        // Pattern values
        topCutoffPanel = new Panel
        {
            Scale = new Vector2(panel.Scale.X * separatedElementWidthFactor, panel.Scale.Y * separatedElementHeightFactor),
            Position = new Vector2(cvp.Left, segmentButton.Bottom + panel.Scale.Y * separatedElementVerDistFactor),
            drawBorder = false,
            drawFill = false,
            Text = "Top cutoff:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont,
        };
        elements.Add(topCutoffPanel);

        topCutoffField = new TextField
        {
            Scale = radiusPanel.Scale,
            Position = new Vector2(radiusPanel.Right, radiusPanel.Top),
            font = Game1.mediumFont,
            textType = UIElement.TextType.numeric,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            MinValue = 0f,
            MaxValue = 1f,
        };
        elements.Add(topCutoffField);

        botCutoffPanel = new Panel
        {
            Scale = new Vector2(panel.Scale.X * separatedElementWidthFactor, panel.Scale.Y * separatedElementHeightFactor),
            Position = new Vector2(cvp.Left, radiusPanel.Bottom),
            drawBorder = false,
            drawFill = false,
            Text = "Bot cutoff:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont,
        };
        elements.Add(botCutoffPanel);

        botCutoffField = new TextField
        {
            Scale = lengthPanel.Scale,
            Position = new Vector2(lengthPanel.Right, lengthPanel.Top),
            font = Game1.mediumFont,
            textType = UIElement.TextType.numeric,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            MinValue = 0f,
            MaxValue = 1f,
        };
        elements.Add(botCutoffField);

        // Index changing buttons
        Color plusColor = new Color(237, 209, 128);
        Color arrowColor = new Color(175, 207, 161);
        Color indexColor = new Color(225, 102, 102);
        Color minusColor = new Color(61, 133, 198);

        // Five square buttons, each 4% of the panel height, spread evenly across the preview box
        // width.
        float indexButtonSpacing = 0.02f;
        int numIndexButtons = 5;
        float totalXScale = cvp.Scale.X;
        float indexButtonScale = panel.Scale.Y * 0.04f;
        float spacingWidthAvailable = totalXScale - numIndexButtons * indexButtonScale;
        // Example: a box 281.6 wide with buttons 27.36 across leaves 281.6 − 136.8 = 144.8, split
        // over four gaps of 36.2.
        float spacing = spacingWidthAvailable / (numIndexButtons - 1);

        leftPlus = new SpriteButton(Game1.plusSymbol)
        {
            Scale = new Vector2(indexButtonScale),
            Position = new Vector2(lengthPanel.Left, lengthPanel.Bottom + panel.Scale.Y * indexButtonSpacing),
            spriteColor = plusColor,
            drawFill = false,
            drawBorder = false,
        };
        elements.Add(leftPlus);

        leftArrow = new SpriteButton(Game1.leftArrowSymbol)
        {
            Scale = new Vector2(indexButtonScale),
            Position = new Vector2(leftPlus.Right + spacing, leftPlus.Top),
            spriteColor = arrowColor,
            drawFill = false,
            drawBorder = false,
        };
        elements.Add(leftArrow);

        indexIndicator = new SpriteButton(Game1.circleSymbol)
        {
            Scale = new Vector2(indexButtonScale),
            Position = new Vector2(leftArrow.Right + spacing, leftPlus.Top),
            spriteColor = indexColor,
            drawFill = false,
            drawBorder = false,
            Text = "1",
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont,
        };
        elements.Add(indexIndicator);

        rightArrow = new SpriteButton(Game1.rightArrowSymbol)
        {
            Scale = new Vector2(indexButtonScale),
            Position = new Vector2(indexIndicator.Right + spacing, leftPlus.Top),
            spriteColor = arrowColor,
            drawFill = false,
            drawBorder = false,
        };
        elements.Add(rightArrow);

        rightPlus = new SpriteButton(Game1.plusSymbol)
        {
            Scale = new Vector2(indexButtonScale),
            Position = new Vector2(rightArrow.Right + spacing, leftPlus.Top),
            spriteColor = plusColor,
            drawFill = false,
            drawBorder = false,
        };
        elements.Add(rightPlus);

        // The minus button sits directly under the index indicator.
        minus = new SpriteButton(Game1.minusSymbol)
        {
            Scale = new Vector2(indexButtonScale),
            Position = new Vector2(indexIndicator.Left, indexIndicator.Bottom),
            spriteColor = minusColor,
            drawFill = false,
            drawBorder = false,
        };
        elements.Add(minus);

        // Separation panels
        float sep1Thickness = 2f;
        float sep1FactorX = 0.65f;
        float sep2FactorX = 0.8f;
        float sep1OffsetY = 0.05f;

        // A short divider, 65% of the panel width, centred under the index buttons.
        Panel sep1 = new()
        {
            Scale = new Vector2(panel.Scale.X * sep1FactorX, sep1Thickness),
            Position = new Vector2(panel.Left + panel.Scale.X * (1f - sep1FactorX) / 2, minus.Bottom),
            drawBorder = false,
            fillColor = Color.Black,
        };
        elements.Add(sep1);

        // A wider divider (80%) placed 5% of the panel height below the first one.
        Panel sep2 = new()
        {
            Scale = new Vector2(panel.Scale.X * sep2FactorX, sep1Thickness),
            Position = new Vector2(panel.Left + panel.Scale.X * (1f - sep2FactorX) / 2, sep1.Position.Y + panel.Scale.Y * sep1OffsetY),
            drawBorder = false,
            fillColor = Color.Black,
        };
        elements.Add(sep2);

        // "Creature" label filling the band between the two dividers.
        Panel creatureLabel = new()
        {
            Scale = new Vector2(panel.Scale.X, sep1OffsetY * panel.Scale.Y),
            Position = new Vector2(panel.Left, sep1.Bottom),
            drawBorder = false,
            drawFill = false,
            Text = "Creature",
            font = Game1.mediumFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(creatureLabel);

        // Creature values

        Panel speedPanel = new()
        {
            Scale = new Vector2(panel.Scale.X * separatedElementWidthFactor, panel.Scale.Y * separatedElementHeightFactor),
            Position = new Vector2(cvp.Left, sep2.Bottom + panel.Scale.Y * separatedElementVerDistFactor),
            drawBorder = false,
            drawFill = false,
            Text = "Speed:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.mediumFont,
        };
        elements.Add(speedPanel);

        speedField = new TextField
        {
            Scale = speedPanel.Scale,
            Position = new Vector2(speedPanel.Right, speedPanel.Top),
            Text = "2",
            MinValue = 0f,
            MaxValue = 10f,
            textType = UIElement.TextType.numeric,
            font = Game1.mediumFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(speedField);

        Panel colorPanel = new()
        {
            Scale = new Vector2(panel.Scale.X * separatedElementWidthFactor, panel.Scale.Y * separatedElementHeightFactor),
            Position = new Vector2(cvp.Left, speedPanel.Bottom),
            drawBorder = false,
            drawFill = false,
            Text = "Color:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.mediumFont,
        };
        elements.Add(colorPanel);

        // The three colour fields split the label's width into thirds and accept whole numbers
        // only.
        redField = new TextField
        {
            Scale = new Vector2(colorPanel.Scale.X / 3, colorPanel.Scale.Y),
            fillColor = indexColor,
            Position = new Vector2(colorPanel.Right, colorPanel.Top),
            Text = "255",
            allowDecimal = false,
            MinValue = 0f,
            MaxValue = 255f,
            textType = UIElement.TextType.numeric,
            font = Game1.smallFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(redField);

        greenField = new TextField
        {
            Scale = redField.Scale,
            fillColor = arrowColor,
            Position = new Vector2(redField.Right, colorPanel.Top),
            Text = "255",
            allowDecimal = false,
            MinValue = 0f,
            MaxValue = 255f,
            textType = UIElement.TextType.numeric,
            font = Game1.smallFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(greenField);

        blueField = new TextField
        {
            Scale = redField.Scale,
            fillColor = new Color(131, 182, 230),
            Position = new Vector2(greenField.Right, colorPanel.Top),
            Text = "255",
            allowDecimal = false,
            MinValue = 0f,
            MaxValue = 255f,
            textType = UIElement.TextType.numeric,
            font = Game1.smallFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(blueField);

        Panel bodyViewPanel = new()
        {
            Scale = speedPanel.Scale,
            Position = new Vector2(cvp.Left, colorPanel.Bottom),
            drawBorder = false,
            Text = "Body view:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont,
        };
        elements.Add(bodyViewPanel);

        bodyViewButton = new()
        {
            Scale = bodyViewPanel.Scale,
            Position = new Vector2(bodyViewPanel.Right, bodyViewPanel.Top),
            Text = "Spline",
            font = Game1.smallFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(bodyViewButton);

        Panel segViewPanel = new()
        {
            Scale = speedPanel.Scale,
            Position = new Vector2(cvp.Left, bodyViewPanel.Bottom),
            drawBorder = false,
            Text = "Seg. view:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont,
        };
        elements.Add(segViewPanel);

        segViewButton = new()
        {
            Scale = segViewPanel.Scale,
            Position = new Vector2(segViewPanel.Right, segViewPanel.Top),
            Text = "None",
            font = Game1.mediumFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(segViewButton);

        Panel outlinePanel = new()
        {
            Scale = segViewPanel.Scale,
            Position = new Vector2(cvp.Left, segViewPanel.Bottom),
            drawBorder = false,
            Text = "Outline:",
            textAlignVertical = UIElement.VerticalTextAlign.center,
            font = Game1.smallFont,
        };
        elements.Add(outlinePanel);

        outlineButton = new()
        {
            Scale = segViewPanel.Scale,
            Position = new Vector2(outlinePanel.Right, outlinePanel.Top),
            Text = "",
            toggleButton = true,
            font = Game1.mediumFont,
            textAlignHorizontal = UIElement.HorizontalTextAlign.center,
            textAlignVertical = UIElement.VerticalTextAlign.center,
        };
        elements.Add(outlineButton);

        // The side panel runs from the top of the first value row down to the first divider.
        float patternSidePanelHeight = sep1.Position.Y - radiusPanel.Position.Y;
        float patternSidePanelWidthFactor = 0.325f;
        patternSidePanel = new()
        {
            Scale = new Vector2(panel.Scale.X * patternSidePanelWidthFactor, patternSidePanelHeight),
            Position = new Vector2(panel.Left - panel.Scale.X * patternSidePanelWidthFactor - buffer, radiusPanel.Position.Y),
        };
        elements.Add(patternSidePanel);

        int patternVerticalCount = 2;
        float patternSpriteFactor = 0.85f;
        // Side length is the smaller of 85% of the panel width and 85% of half its height, so two
        // icons always fit stacked.
        float patternSpriteSide = MathF.Min(patternSidePanel.Scale.X * patternSpriteFactor, patternSidePanelHeight / patternVerticalCount * patternSpriteFactor);
        float patternSpriteBufferX = (patternSidePanel.Scale.X - patternSpriteSide) / 2;
        // Spare vertical space is split into one gap per icon; with a height of 200 and icons of
        // 85, each gap is 15.
        float patternSpriteBufferY = (patternSidePanelHeight - patternVerticalCount * patternSpriteSide) / patternVerticalCount;
        triangleButton = new SpriteButton(Game1.triangleIcon)
        {
            Position = patternSidePanel.TopLeft + new Vector2(patternSpriteBufferX, (patternSidePanel.Scale.Y - ((patternVerticalCount - 1) * patternSpriteBufferY + patternVerticalCount * patternSpriteSide)) / 2),
            Scale = new Vector2(patternSpriteSide),
            spriteColor = Color.Coral,
            drawBorder = false,
            drawFill = true,
            toggleButton = true,
        };
        elements.Add(triangleButton);

        starButton = new SpriteButton(Game1.starIcon)
        {
            Position = new Vector2(triangleButton.Left, triangleButton.Bottom + patternSpriteBufferY),
            Scale = triangleButton.Scale,
            spriteColor = Color.Coral,
            drawBorder = false,
            drawFill = true,
            toggleButton = true
        };
        elements.Add(starButton);

        // Anchored to the bottom-right of the screen and inset by the same gap; it is the only
        // control that works with nothing selected.
        newCreatureButton = new SpriteButton(Game1.plusSymbol)
        {
            anchorHorizontal = UIElement.AnchorHorizontal.right,
            anchorVertical = UIElement.AnchorVertical.bottom,
            Scale = Vector2.One * panel.Scale.X * 0.25f,
            Position = -Vector2.One * buffer,
            fillColor = Color.White,
            borderColor = Color.Black,
            spriteColor = Color.Gray,
            spriteScale = 0.8f,
        };
        elements.Add(newCreatureButton);

        // Starts the freshly built menu in the no-selection state.
        DefaultText();
    }
}
