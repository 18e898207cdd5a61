/*
 * Stores a font, a string, a position and a color so the text can be drawn later with
 * SpriteBatch.DrawString. UIElement.DrawText creates these and hands them to Game1.AddQueueText.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Fish.UI
{
    public class QueueText
    {
        private readonly SpriteFont font;
        private readonly string text;
        private readonly Vector2 position;
        private readonly Color color;

        private QueueText() { }

        public QueueText(SpriteFont _font, string _text, Vector2 _position, Color _color)
        {
            font = _font;
            text = _text;
            position = _position;
            color = _color;
        }

        public void Draw(SpriteBatch sb)
        {
            sb.DrawString(font, text, position, color);
        }
    }
}
