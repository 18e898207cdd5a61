/*
 * Models an axis-aligned rectangle as a top-left position plus a width/height scale, and derives
 * its edges and corners from those two vectors. The Contains overloads all use inclusive
 * comparisons, and ToRectangle converts the bounds to an integer Rectangle.
 */
using Microsoft.Xna.Framework;
namespace Fish.UI
{
    public class Bounds
    {
        Vector2 position;
        Vector2 scale;

        public Vector2 Position
        {
            get { return position; }
            set { position = value; }
        }

        public Vector2 Scale
        {
            get { return scale; }
            set { scale = value; }
        }

        public float X
        {
            get { return position.X; }
            set { position.X = value; }

        }
        public float Y
        {
            get { return position.Y; }
            set { position.Y = value; }
        }
        public float Width
        {
            get { return scale.X; }
            set { scale.X = value; }
        }
        public float Height
        {
            get { return scale.Y; }
            set { scale.Y = value; }
        }

        public float Left { get { return position.X; } }
        public float Right { get { return position.X + scale.X; } }
        public float Top { get { return position.Y; } }
        public float Bottom { get { return position.Y + scale.Y; } }

        public Vector2 TopLeft { get { return position; } }
        public Vector2 TopRight { get { return new Vector2(position.X + scale.X, position.Y); } }
        public Vector2 BottomLeft { get { return new Vector2(position.X, position.Y + scale.Y); } }
        public Vector2 BottomRight { get { return new Vector2(position.X + scale.X, position.Y + scale.Y); } }

        /// <summary>
        /// Returns true when the two rectangles overlap or just touch, so b need not lie wholly
        /// inside. For example, this at (0,0) sized 10x10 and b at (10,5) sized 2x2 give Right 10
        /// &gt;= b.Left 10, so the result is true.
        /// </summary>
        public bool Contains(Bounds b)
        {
            return Left <= b.Right && Right >= b.Left && Top <= b.Bottom && Bottom >= b.Top;
        }

        /// <summary>
        /// Edges count as inside: with position (0,0) and scale (10,10), the point (10,10) is
        /// contained.
        /// </summary>
        public bool Contains(Vector2 pos)
        {
            return Left <= pos.X && Right >= pos.X && Top <= pos.Y && Bottom >= pos.Y;
        }

        public static bool Contains(Bounds a, Bounds b)
        {
            return a.Left <= b.Right && a.Right >= b.Left && a.Top <= b.Bottom && a.Bottom >= b.Top;
        }

        public static bool Contains(Bounds b, Vector2 pos)
        {
            return b.Left <= pos.X && b.Right >= pos.X && b.Top <= pos.Y && b.Bottom >= pos.Y;
        }

        /// <summary>
        /// Casting to int truncates toward zero, so position (1.7, 2.2) with scale (3.9, 4) becomes
        /// Rectangle(1, 2, 3, 4).
        /// </summary>
        public Rectangle ToRectangle()
        {
            return new Rectangle((int)position.X, (int)position.Y, (int)scale.X, (int)scale.Y);
        }

        public static Rectangle ToRectangle(Bounds b)
        {
            return new Rectangle((int)b.position.X, (int)b.position.Y, (int)b.scale.X, (int)b.scale.Y);
        }
    }
}
