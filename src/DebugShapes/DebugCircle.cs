/*
 * Debug shape that draws a circle through ShapeBatch.Circle, at the inherited position with its
 * own radius and the inherited color.
 */
using Microsoft.Xna.Framework;
using ShapeUtils;

namespace Fish.DebugShapes
{
    internal class DebugCircle : DebugShape
    {
        public float radius;

        public DebugCircle(Vector2 _position, float _radius, Color _color) : base(_position, _color)
        {
            this.radius = _radius;
        }

        public override void Draw()
        {
            ShapeBatch.Circle(position, radius, color);
        }
    }
}
