/*
 * Debug shape that draws a filled box through ShapeBatch.Box. It passes the inherited position as
 * x and y, and its scale as width and height.
 */
using ShapeUtils;

namespace Fish.DebugShapes
{
    internal class DebugBox : DebugShape
    {
        public Microsoft.Xna.Framework.Vector2 scale;

        public DebugBox(Microsoft.Xna.Framework.Vector2 _position, Microsoft.Xna.Framework.Vector2 _scale, Microsoft.Xna.Framework.Color _color) : base(_position, _color)
        {
            this.scale = _scale;
        }

        public override void Draw()
        {
            ShapeBatch.Box(position.X, position.Y, scale.X, scale.Y, color);
        }
    }
}
