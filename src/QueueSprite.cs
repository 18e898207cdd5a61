/*
 * Holds a texture, a destination rectangle and a tint so the sprite can be drawn later with a
 * SpriteBatch that is already between Begin and End.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Fish
{
    public class QueueSprite
    {
        public Texture2D sprite;
        public Rectangle rectangle;
        public Color color;
        private QueueSprite() { }
        public QueueSprite(Texture2D _sprite, Rectangle _rectangle, Color _color)
        {
            sprite = _sprite;
            rectangle = _rectangle;
            color = _color;
        }
        public void Draw(SpriteBatch sb)
        {
            sb.Draw(sprite, rectangle, color);
        }
    }
}
