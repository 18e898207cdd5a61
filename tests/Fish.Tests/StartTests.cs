/*
 * Checks the shared game as it starts: a 1500 by 1000 back buffer, a loaded large font, three
 * creatures with a moving PathCreature third, something drawn at each head, the "+" button's grey
 * middle and black border at the bottom right, and a hidden editor.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Xunit;

namespace Fish.Tests;

public class StartTests
{
    [Fact]
    public void StartsWithThreeCreaturesDrawnAndTheNewCreatureButton()
    {
        Window.Deselect();
        GraphicsDevice device = Window.Game.GraphicsDevice;
        Assert.Equal(1500, device.PresentationParameters.BackBufferWidth);
        Assert.Equal(1000, device.PresentationParameters.BackBufferHeight);
        Assert.NotNull(Game1.largeFont);
        Assert.Equal(3, Window.Creatures.Count);
        Assert.IsType<PathCreature>(Window.Creatures[2]);

        Vector2 pathHead = Window.Creatures[2].SegmentPosition(0);
        Window.Frame(3);
        Assert.NotEqual(pathHead, Window.Creatures[2].SegmentPosition(0));

        Color[] screen = new Color[1500 * 1000];
        device.GetBackBufferData(screen);
        Color background = new Color(225, 212, 219);
        foreach (Creature creature in Window.Creatures)
        {
            Point head = creature.SegmentPosition(0).ToPoint();
            // Heads outside the buffer are skipped, since the swimmer can leave the window; any
            // head inside must cover the background colour.
            if (head.X >= 0 && head.Y >= 0 && head.X < 1500 && head.Y < 1000)
                Assert.NotEqual(background, screen[head.Y * 1500 + head.X]);
        }
        // The "+" button sits at the bottom right: its grey-tinted sprite in the middle, a black border.
        Assert.Equal(Color.Gray, screen[911 * 1500 + 1411]);
        Assert.Equal(Color.Black, screen[911 * 1500 + 1461]);
        Assert.False(Window.Editor.visible);
    }
}
