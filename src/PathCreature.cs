/*
 * A creature that follows a spline through its path points instead of using its base movement. A
 * progress value keeps the segment index in its integer part and the position inside that segment
 * in its fraction. Each Update advances progress, moves the creature to the matching spline point
 * and then runs the base update. Optional flags draw the path as points, straight lines or a
 * ribbon.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Fish.DebugShapes;

namespace Fish
{
    internal class PathCreature : Creature
    {
        Spline path;
        List<Vector2> pathVectors;
        public float speed = 3;
        float progress = 0;
        public bool drawPathLinear = false;
        public bool drawPathSpline = false;
        public bool drawPathPoints = false;

        public PathCreature() : base()
        {
            pathVectors = new List<Vector2>();
        }

        public PathCreature(Vector2[] _segments) : base(_segments)
        {
            pathVectors = new List<Vector2>();
        }

        public PathCreature(Vector2[] _segments,Vector2[] _pathVectors) : base(_segments)
        {
            pathVectors = _pathVectors.ToList();
            UpdatePath();
            creatureColor = new Color(90, 214, 133);
        }

        public override void Update()
        {
            if (path == null)
            {
                base.Update();
                return;
            }
            // Dividing speed by the current segment's arc length moves the creature about speed
            // units of arc per update. Example: speed 3 on a 150-unit segment adds 0.02.
            progress += speed / path.SegmentLength((int)progress);
            // Wraps at the segment count (points minus one), so after the last segment the
            // creature starts again at the first point.
            progress %= pathVectors.Count - 1;
            MoveCreature(path.CalculateSplinePoint((int)progress, progress % 1), 0);
            base.Update();
        }

        public override void Draw()
        {
            base.Draw();

            if (drawPathLinear)
            {
                DrawLinearPath();
            }
            if (drawPathSpline)
            {
                DrawSplinePath(path);
            }
            if (drawPathPoints)
            {
                DrawPointsPath();
            }
        }
        /// <summary>
        /// A spline needs at least one segment. With one point or none, path stays null and Update
        /// uses only the base behaviour.
        /// </summary>
        void UpdatePath()
        {
            if (pathVectors.Count > 1) {
                 path = new Spline(pathVectors.ToArray());
            }
            else
            {
                path = null;
            }
        }

        void DrawPointsPath()
        {
            for (int i = 0; i < pathVectors.Count; i++)
            {
                Game1.AddDebugShape(new DebugCircle(pathVectors[i], 6, Color.Orange));
            }
        }
        void DrawLinearPath()
        {
            for (int i = 1; i < pathVectors.Count; i++)
            {
                Game1.AddDebugShape(new DebugLine(pathVectors[i - 1], pathVectors[i], 4, Color.Yellow));
            }
            // Joins the last point back to the first to close the outline. This needs at least one
            // path point.
            Game1.AddDebugShape(new DebugLine(pathVectors[pathVectors.Count - 1], pathVectors[0], 4, Color.Yellow));
        }
        /// <summary>
        /// Evaluates the spline at splineSamples values of t, spread evenly from 0 to 1 inclusive,
        /// and collects the unit normals. It then stores a ribbon of half-width 3 in the inherited
        /// mesh field and draws it. A non-null path is required.
        /// </summary>
        void DrawSplinePath(Spline spline)
        {
            Vector2[] points = new Vector2[splineSamples];
            Vector2[] orthogonals = new Vector2[splineSamples];
            for (int i = 0; i < splineSamples; i++)
            {
                points[i] = spline.SamplePoint(i / (float)(splineSamples - 1), out orthogonals[i]);
            }
            mesh = CreatePathMesh(points, orthogonals, 3f);
            mesh.Draw(Color.Thistle);
        }
        /// <summary>
        /// Builds a ribbon with two vertices per point, offset along that point's unit normal by
        /// plus and minus radius. Each pair of neighbouring points gets two triangles, (2i, 2i+2,
        /// 2i+3) and (2i, 2i+1, 2i+3). Example: 3 points give 6 vertices and 12 indices.
        /// </summary>
        internal Mesh CreatePathMesh(Vector2[] points, Vector2[] orthogonals, float radius)
        {
            Vector2[] vertices = new Vector2[points.Length * 2];
            int[] order = new int[3 * (2 * (points.Length - 1))];
            for (int i = 0; i < points.Length; i++)
            {
                vertices[i * 2] = points[i] + orthogonals[i] * radius;
                vertices[i * 2 + 1] = points[i] - orthogonals[i] * radius;
                if (i != points.Length - 1)
                {
                    order[i * 6] = i * 2;
                    order[i * 6 + 1] = i * 2 + 2;
                    order[i * 6 + 2] = i * 2 + 3;
                    order[i * 6 + 3] = i * 2;
                    order[i * 6 + 4] = i * 2 + 1;
                    order[i * 6 + 5] = i * 2 + 3;
                }
            }
            return new Mesh(vertices, order);
        }
        Vector2[] SegmentPositions()
        {
            Vector2[] points = new Vector2[segments.Count];
            for (int i = 0; i < segments.Count; i++)
            {
                points[i] = segments[i].position;
            }
            return points;
        } 
    }
}
