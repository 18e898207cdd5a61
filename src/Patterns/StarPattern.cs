/*
 * Builds a four-pointed star mesh made of a central square with a triangle on each side, sized so
 * the top and bottom tips sit at y = -0.5 and 0.5. The constructor caches the tips and square
 * corners, sets HighestY, LowestY and Length, then calls CreateMesh. CreateMesh fills the
 * inherited points and triangles arrays as consecutive triangle strips and wraps them in a Mesh
 * that GetMesh returns. CopyPattern rebuilds a star from the recovered constructor argument and
 * copies the color and flip flags.
 */
using Fish.DebugShapes;
using Microsoft.Xna.Framework;
using ShapeUtils;
using System;
using System.Diagnostics;

namespace Fish.Patterns
{
    internal class StarPattern : Pattern
    {
        /// <summary>
        /// Dividing by √2/2 undoes the factor the constructor applied, giving back the constructor
        /// argument passed through MyFuncs.Truncate with 3 places. The default 0.5 gives 0.5.
        /// </summary>
        public float AdjustedSquareRadius { get { return (MyFuncs.Truncate(squareRadius / (MathF.Sqrt(2)/2), 3)); } }
        /// <summary>
        /// Complement of AdjustedSquareRadius to 1, also passed through MyFuncs.Truncate with 3
        /// places.
        /// </summary>
        public float AdjustedTriHeight { get { return MyFuncs.Truncate(1 - AdjustedSquareRadius, 3); } }

        public const int PointsPerSide = 9;
        public readonly float squareRadius;
        public readonly float triangleHeight;

        private Vector2 top;
        private Vector2 bottom;
        private Vector2 left;
        private Vector2 right;
        private Vector2 squareTL;
        private Vector2 squareTR;
        private Vector2 squareBL;
        private Vector2 squareBR;

        public StarPattern() : this(0.5f) { }

        public StarPattern(float _squareRadius)
        {
            // The stored radius is the argument times √2/2, and triangleHeight is its remainder to
            // 1. So squareRadius + triangleHeight is always 1, and each tip below ends at distance
            // 0.5 after the halving.
            squareRadius = _squareRadius * (MathF.Sqrt(2)/2);
            triangleHeight = 1 - squareRadius;

            #region find and cache point locations
            top = -Vector2.UnitY * (squareRadius + triangleHeight);
            bottom = Vector2.UnitY * (squareRadius + triangleHeight);
            right = Vector2.UnitX * (squareRadius + triangleHeight);
            left = -Vector2.UnitX * (squareRadius + triangleHeight);

            // Each corner is √2/2·squareRadius from the center on both axes. The default 0.5 gives
            // squareRadius ≈ 0.3536 and corners at (±0.25, ±0.25). Unlike the tips, the corners
            // are not halved.
            squareTL = new Vector2(-1.414214f, -1.414214f) / 2;
            squareTL *= squareRadius;
            squareTR = squareTL;
            squareTR.X *= -1;
            squareBL = squareTL;
            squareBL.Y *= -1;
            squareBR = -squareTL;

            top /= 2;
            bottom /= 2;
            right /= 2;
            left /= 2;
            #endregion

            // Length is always 1, measured from -0.5 to 0.5.
            HighestY = top.Y;
            LowestY = bottom.Y;
            Length = bottom.Y - top.Y;

            mesh = CreateMesh();
        }

        public override Mesh GetMesh()
        {
            return mesh;
        }

        public override Pattern CopyPattern()
        {
            return new StarPattern(squareRadius / (MathF.Sqrt(2)/2)) { color = color, flipVertical = flipVertical, flipHorizontal = flipHorizontal };
        }

        private Mesh CreateMesh()
        {
            #region initialize points and triangles
            // 84 points: 18 for the square, 17 each for the top and bottom triangles (a tip plus 8
            // row pairs), and 16 each for the right and left sides. 222 triangle indices make 74
            // triangles.
            points = new Vector2[84];
            triangles = new int[(points.Length - 10) * 3];
            #endregion

            #region create square mesh
            //create the ordered square points and tris
            for (int i=0; i<PointsPerSide; i++)
            {
                // Row i pairs a left-edge point at even index 2i with a right-edge point at odd
                // index 2i+1. Each band between rows gets two triangles, so 8 bands fill triangle
                // slots 0 to 47.
                float t = (i) / 8f;
                this.points[i*2] = Vector2.Lerp(squareTL, squareBL, t);
                this.points[i*2+1] = Vector2.Lerp(squareTR, squareBR, t);

                if (i != 8)
                {
                    triangles[i*6] = i*2;
                    triangles[i*6 + 1] = i*2+1;
                    triangles[i*6 + 2] = i*2+2;
                    triangles[i*6 + 3] = i*2+1;
                    triangles[i*6 + 4] = i*2+2;
                    triangles[i*6 + 5] = i*2+3;
                }
            }
            #endregion

            int pC = 18; //the number of points already created for this mesh
            int tC = 48; //the number of point references within the triangles array

            #region create top tri
            //initialize the top point and first row
            this.points[pC] = top;

            for (int i=0; i<8; i++)
            {
                float t = (i+1) / 8f;
                // Rows start at t = 1/8 because the tip itself sits at pC. The last row (t = 1)
                // lands exactly on squareTL and squareTR, duplicating the square's top corners.
                this.points[i*2+1 + pC] = Vector2.Lerp(top, squareTL, t);
                this.points[i*2+2 + pC] = Vector2.Lerp(top, squareTR, t);
            }

            //create the triangle indicies for the top part
            for (int i=0; i<20; i++)
            {
                triangles[i*3 + tC] = pC+i;
                triangles[i*3+1 + tC] = pC+1+i;
                triangles[i*3+2 + tC] = pC+2+i;
            }

            // The top section used indices 18..34, which is 17 points. A strip over 17 points has
            // 15 triangles, hence 45 indices.
            pC += 17;
            tC += 45;
            #endregion
            #region create bottom tri
            //initialize the bottom point and last row
            this.points[pC] = bottom;

            for (int i=0; i<8; i++)
            {
                float t = (i+1) / 8f;
                this.points[i*2+1 + pC] = Vector2.Lerp(bottom, squareBL, t);
                this.points[i*2+2 + pC] = Vector2.Lerp(bottom, squareBR, t);
            }

            //create the triangle indicies for the bottom part
            for (int i=0; i<18; i++)
            {
                triangles[i*3 + tC] = pC+i;
                triangles[i*3+1 + tC] = pC+1+i;
                triangles[i*3+2 + tC] = pC+2+i;
            }

            pC += 17;
            tC += 45;
            #endregion
            #region create right mesh
            //initialize the right column start and end points
            this.points[pC] = squareTR;
            this.points[pC+18-3] = squareBR;

            //create the mesh based on if the point is before or after the middle
            for(int i=1; i<8; i++)
            {
                // Odd offsets walk down the square edge while even offsets follow the outer edge.
                // For i < 4 they run from squareTR toward the right tip; from i = 4 (t = 0.5,
                // remapped to 0) they run from the tip toward squareBR, so offset 8 is exactly the
                // right tip. The left side below works the same way.
                float t = (i) / 8f;
                this.points[i*2-1 + pC] = Vector2.Lerp(squareTR, squareBR, t);
                if (t*2 < 1) this.points[i*2 + pC] = Vector2.Lerp(squareTR, right, t*2);
                else this.points[i*2 + pC] = Vector2.Lerp(right, squareBR, (t-0.5f)*2);
            }

            //create the triangle indicies
            for (int i=0; i<14; i++)
            {
                triangles[i*3 + tC] = pC+i;
                triangles[i*3+1 + tC] = pC+1+i;
                triangles[i*3+2 + tC] = pC+2+i;
            }

            // 16 points give a 14-triangle strip, which is 42 indices. The left side then fills
            // points 68..83 and triangle slots 180..221, the ends of both arrays.
            pC += 16;
            tC += 42;
            #endregion
            #region create left mesh
            //repeat the previous step for the other edge
            this.points[pC] = squareTL;
            this.points[pC+18-3] = squareBL;

            for(int i=1; i<8; i++)
            {
                float t = (i) / 8f;
                this.points[i*2-1 + pC] = Vector2.Lerp(squareTL, squareBL, t);
                if (t*2 < 1) this.points[i*2 + pC] = Vector2.Lerp(squareTL, left, t*2);
                else this.points[i*2 + pC] = Vector2.Lerp(left, squareBL, (t-0.5f)*2);
            }

            //create the triangle indicies
            for (int i=0; i<14; i++)
            {
                triangles[i*3 + tC] = pC+i;
                triangles[i*3+1 + tC] = pC+1+i;
                triangles[i*3+2 + tC] = pC+2+i;
            }
            #endregion

            return new Mesh(this.points, triangles);
        }

        public void DisplayMesh()
        {
            // Calls CreateMesh again, which also replaces the points and triangles fields. It
            // works on this local mesh rather than the cached one.
            Mesh mesh = CreateMesh();

            // A scale of 600 and an offset of (500,500) map the star to screen pixels, so each tip
            // at 0.5 lands 300 pixels from the center.
            float scale = 600;
            Vector2 pos = new Vector2(500, 500);

            mesh.Scale(scale);
            mesh.Translate(pos);
            foreach(var val in mesh.Vertices)
            {
                Game1.AddDebugShape(new DebugCircle(val, 5, Color.Red));
            }
            mesh.Draw();

            Game1.AddDebugShape(new DebugCircle(top*scale + pos, 5, Color.Green));
            Game1.AddDebugShape(new DebugCircle(left*scale + pos, 5, Color.Green));
            Game1.AddDebugShape(new DebugCircle(bottom*scale + pos, 5, Color.Green));
            Game1.AddDebugShape(new DebugCircle(right*scale + pos, 5, Color.Green));

            Game1.AddDebugShape(new DebugCircle(squareBL*scale + pos, 5, Color.Yellow));
            Game1.AddDebugShape(new DebugCircle(squareBR*scale + pos, 5, Color.Yellow));
            Game1.AddDebugShape(new DebugCircle(squareTL*scale + pos, 5, Color.Yellow));
            Game1.AddDebugShape(new DebugCircle(squareTR*scale + pos, 5, Color.Yellow));

            // Compares every pair of triangles by their index triples in the same order. A repeat
            // with its vertices reordered is not reported.
            for(int i=0; i<triangles.Length-3; i+=3) //for all triangles
            {
                for(int j=i+3; j<triangles.Length; j+=3) //for all following triangles
                {
                    if (triangles[i] == triangles[j] &&
                        triangles[i + 1] == triangles[j + 1] &&
                        triangles[i + 2] == triangles[j + 2])
                    {
                        Debug.WriteLine("repeat at " + i + "  " + j);
                    }
                }
            }
        }
    }
}
