/*
 * Builds a triangle mesh with the apex up and the base running from x = -0.5 to 0.5, optionally
 * cut flat at the top so it can join a pattern above. The constructor computes the connection
 * points, HighestY, LowestY and Length. CreateMesh then fills the inherited points and triangles
 * arrays as one strip of rows, adding an apex triangle only when there is no top connection.
 */
using Microsoft.Xna.Framework;
using System;

namespace Fish.Patterns
{
    internal class TrianglePattern : Pattern
    {
        public const int PointsPerSide = 25;

        public static readonly Vector2 triangleTop   = new Vector2(0f, -0.274094f);
        public static readonly Vector2 triangleBotLeft = new Vector2(-0.5f, 0.433012f);
        public static readonly Vector2 triangleBotRight  = new Vector2(0.5f, 0.433012f);
        private const float BaseSideLength = 1f;

        public readonly float tConHeight;
        public readonly float bConDist;

        #region constructors

        public TrianglePattern(bool topConnected, float topConnectionHeight, bool botConnected, float botConnectionDist)
        {
            topConnection = topConnected;
            botConnection = botConnected;

            tConHeight = topConnectionHeight;
            bConDist = botConnectionDist;

            // Top connection points are a fraction of the way down each slanted side from the
            // apex. Bottom connection points are a fraction along the base from each end; the
            // default botConnectionDist of 0.25 gives base points at x = -0.25 and 0.25.
            topConnection1 = Vector2.Lerp(triangleTop, triangleBotLeft, topConnectionHeight);
            topConnection2 = Vector2.Lerp(triangleTop, triangleBotRight, topConnectionHeight);

            botConnection1 = Vector2.Lerp(triangleBotLeft, triangleBotRight, botConnectionDist);
            botConnection2 = Vector2.Lerp(triangleBotLeft, triangleBotRight, 1 - botConnectionDist);

            if (topConnection) { Length = MathF.Abs(triangleBotRight.Y - topConnection1.Y); }
            else               { Length = MathF.Abs(triangleBotRight.Y - triangleTop.Y); }

            // HighestY comes from topConnection1 even when there is no top connection. With
            // topConnectionHeight 0 it equals the apex.
            HighestY = topConnection1.Y;
            LowestY = triangleBotRight.Y;

            mesh = CreateMesh();
        }
        public TrianglePattern(float topConnectionHeight, float botConnectionDist) : this(false, topConnectionHeight, false, botConnectionDist) { }
        public TrianglePattern() : this(false, 0f, false, 0.25f) { }

        #endregion

        public override Mesh GetMesh()
        {
            return mesh;
        }

        public override Pattern CopyPattern()
        {
            return new TrianglePattern(topConnection, tConHeight, botConnection, bConDist) { color = color, flipVertical = flipVertical, flipHorizontal = flipHorizontal };
        }

        private Mesh CreateMesh()
        {
            if (!topConnection)//no top connection, just the tri
            {
                // Unconnected: 24 rows of two points plus the apex gives 49 points. 23 bands of
                // two triangles plus one apex triangle gives 47 triangles, or 141 indices.
                // Connected: there is no apex, giving 48 points and 138 indices.
                points = new Vector2[PointsPerSide * 2 - 1];//49
                triangles = new int[141];
            }
            else//top connection split the triangles into two halves
            {
                points = new Vector2[PointsPerSide * 2 - 2];//48
                triangles = new int[138];
            }

            //generate the vertecies first
            //and create the triangles along the way
            for (int i=0; i<PointsPerSide-1; i++) //0 - 23
            {
                // Unconnected rows run from a = 1/24 to 1, because the apex is added separately.
                // Connected rows run from a = 0, the cut edge itself, down to 1.
                float a = !topConnection ? (i + 1) / (float)(PointsPerSide-1) : (i) / (float)(PointsPerSide-2);

                Vector2 p1, p2;
                if (!topConnection)
                {
                    p1 = Vector2.Lerp(triangleTop, triangleBotLeft, a);
                    p2 = Vector2.Lerp(triangleTop, triangleBotRight, a);
                }
                else
                {
                    p1 = Vector2.Lerp(topConnection1, triangleBotLeft, a);
                    p2 = Vector2.Lerp(topConnection2, triangleBotRight, a);
                }

                points[i*2] = p1;
                points[i*2+1] = p2;

                if (i < PointsPerSide-2)
                {
                    //create the triangles
                    //this is a cookie cutter pattern that is easy to calculate

                    //rightmost point, leftmost point, nextleftmost
                    triangles[i*6] = i*2;
                    triangles[i*6+1] = i*2+1;
                    triangles[i*6+2] = i*2+2;
                    //reverse the order of the next triangle back to the original order
                    triangles[i*6+3] = i*2+1;
                    triangles[i*6+4] = i*2+2;
                    triangles[i*6+5] = i*2+3;
                }
            }

            if (!topConnection)
            {
                // The apex goes in the last slot, index 48, and its triangle closes the gap above
                // the first row (indices 0 and 1).
                points[^1] = triangleTop;

                triangles[^3] = 0;
                triangles[^2] = 1;
                triangles[^1] = points.Length-1;
            }

            return new Mesh(points, triangles);
        }
    }
}
