/*
 * Abstract base gives debug shapes a position and color; the line shape adds endpoints and
 * thickness and draws through ShapeUtils.ShapeBatch.
 */
using Microsoft.Xna.Framework;

namespace Fish.DebugShapes;

internal class DebugLine : DebugShape {

    public Vector2 point1;
    public Vector2 point2;
    public float thickness;

    /// <summary>
    /// Position copies the first endpoint, but Draw uses only point1 and point2, so changing
    /// position later does not move the line.
    /// </summary>
    public DebugLine(Vector2 _point1, Vector2 _point2, float _thickness, Color _color) : base(_point1, _color) {
        point1 = _point1;
        point2 = _point2;
        thickness = _thickness;
    }

    public override void Draw() {
        ShapeUtils.ShapeBatch.Line(point1, point2, thickness, color);
    }

}

public abstract class DebugShape {
    
    public Vector2 position;
    public Color color;
    
    public abstract void Draw();
    
    /// <summary>
    /// Private, so subclasses must call the constructor that sets position and color.
    /// </summary>
    private DebugShape() { }
    public DebugShape(Vector2 _position, Color _color) {
        position = _position;
        color = _color;
    }
    
}
