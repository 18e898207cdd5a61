/*
 * Models a body as a chain of circular segments, each with a position, a radius and a distance to
 * the next segment, and draws it. Dragging any segment through MoveCreature re-spaces the rest
 * outward from it, with an optional angle limit. Drawing fits a Spline through the segment centres
 * and uses radiiSpline, which maps distance along the body to radius, to widen that centreline
 * into a triangle-strip mesh with capped ends. It then bends pattern meshes along the body and
 * outlines the creature when the editor reports it selected. The segment-changing methods
 * recompute creatureLength and radiiSpline and re-run MoveCreature from the head, and pattern
 * changes clear the cached pattern triangles.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Fish.Patterns;
using ShapeUtils;

namespace Fish
{
    class Creature
    {
        /// <summary>
        /// Last body mesh built by DrawLinear or DrawSpline; it is rebuilt on every draw in those
        /// modes.
        /// </summary>
        protected Mesh mesh;
        /// <summary>
        /// Sum of lengthToNext over every segment but the last, so the tail's own lengthToNext
        /// never counts.
        /// </summary>
        protected float creatureLength;
        /// <summary>
        /// Index 0 is the end capped with HeadingAngle and the last index is capped with
        /// TailingAngle; each segment's lengthToNext is the link to the segment after it.
        /// </summary>
        protected List<CreatureSegment> segments;
        /// <summary>
        /// Built by ConstructRadiiSpline from (cumulative length, radius) points and sampled with a
        /// parameter normalised to 0..1 along the body.
        /// </summary>
        protected SingleSpline radiiSpline;
        protected List<Pattern> patterns;

        /// <summary>
        /// Cached triangle indices of the combined patterns, reused while correctPatternTriangles
        /// is true.
        /// </summary>
        protected int[] patternTriangles;
        /// <summary>
        /// Cleared by every pattern add, insert, remove and set, and by GetPattern, since its
        /// caller receives the live Pattern.
        /// </summary>
        protected bool correctPatternTriangles;
        /// <summary>
        /// When true, DrawPatterns recombines only pattern vertices and reuses the cached
        /// triangles; when false it recombines the full meshes every frame.
        /// </summary>
        public bool savePatternTriangles = true;

        /// <summary>
        /// Number of centreline samples in the Spline render modes; the setter keeps it positive.
        /// </summary>
        protected int splineSamples;
        protected bool constrainAngle, drawPatterns, drawOutline, stretchPatterns;

        protected static Color segmentHighlightColor = Color.LightGreen;
        protected static float segmentHighlightWidth = 6f;

        protected static Color patternColor = Color.Coral;

        protected static Color outlineColor = Color.Red;
        protected static float outlineWidth = 6f;

        /// <summary>
        /// The Linear modes sample the straight polyline through the segment centres, and the
        /// Spline modes sample the fitted Spline; the Points variants draw sample dots and edge
        /// dots instead of a mesh.
        /// </summary>
        public enum RenderMode
        {
            Linear,
            LinearPoints,
            Spline,
            SplinePoints
        }

        /// <summary>
        /// Chooses what Draw adds over the body: nothing, filled head and tail circles, every
        /// circle filled, or every circle outlined.
        /// </summary>
        public enum SegmentView
        {
            None,
            HeadTail,
            Solid,
            Outline
        }

        protected RenderMode renderMode;
        protected SegmentView segmentMode;

        public Color creatureColor = Color.White;

        /// <summary>
        /// Outline samples per unit of creatureLength, before DrawOutline halves the count.
        /// </summary>
        protected int outlineSamplesPerLength;

        /// <summary>
        /// Non-positive values are ignored, leaving the previous sample count in place.
        /// </summary>
        public int SplineSamples
        {
            get
            {
                return splineSamples;
            }
            set
            {
                if (value > 0)
                    splineSamples = value;
            }
        }

        public bool ConstrainAngle
        {
            get
            {
                return constrainAngle;
            }
            set
            {
                constrainAngle = value;
            }
        }

        public bool DoDrawPatterns
        {
            get
            {
                return drawPatterns;
            }
            set
            {
                drawPatterns = value;
            }
        }

        public int NumSegments
        {
            get { return segments.Count; }
        }

        public int NumPatterns
        {
            get { return patterns.Count; }
        }

        public bool DoDrawOutline
        {
            get
            {
                return drawOutline;
            }
            set
            {
                drawOutline = value;
            }
        }

        public bool StretchPatterns
        {
            get
            {
                return stretchPatterns;
            }
            set
            {
                stretchPatterns = value;
            }
        }

        public RenderMode Render
        {
            get
            {
                return renderMode;
            }
            set
            {
                renderMode = value;
            }
        }

        public SegmentView SegmentMode
        {
            get
            {
                return segmentMode;
            }
            set
            {
                segmentMode = value;
            }
        }

        /// <summary>
        /// Non-positive values are ignored, keeping at least one sample per length.
        /// </summary>
        public int OutlineSamplesPerLength
        {
            get
            {
                return outlineSamplesPerLength;
            }
            set
            {
                if (value > 0)
                    outlineSamplesPerLength = value;
            }
        }

        /// <summary>
        /// Starts with no segments, so unlike the other constructors it cannot call MoveCreature,
        /// which reads segments[0].
        /// </summary>
        public Creature()
        {
            segments = new List<CreatureSegment>();
            patterns = new List<Pattern>();

            renderMode = RenderMode.Spline;

            constrainAngle = true;
            drawPatterns = true;
            drawOutline = true;
            // Set through the property so that the positive-value check applies.
            SplineSamples = 150;
            outlineSamplesPerLength = 1;

            ConstructRadiiSpline();
            CalculateCreatureLength();
        }

        /// <summary>
        /// Each position gets the default radius and link length; MoveCreature from the head then
        /// re-spaces every later segment to its link length. At least one position is required.
        /// </summary>
        public Creature(Vector2[] _segments)
        {
            segments = new List<CreatureSegment>();

            for (int i = 0; i < _segments.Length; i++)
            {
                segments.Add(new CreatureSegment(_segments[i]));
            }

            patterns = new List<Pattern>();

            renderMode = RenderMode.Spline;

            constrainAngle = true;
            drawPatterns = true;
            drawOutline = true;
            SplineSamples = 150;
            outlineSamplesPerLength = 1;

            ConstructRadiiSpline();
            CalculateCreatureLength();
            MoveCreature(segments[0].position, 0);
        }

        /// <summary>
        /// Segments are rebuilt through CreatureSegment's copy constructor, so this creature never
        /// shares segment objects with the source, and patterns pass through CopyPattern. Reading
        /// the source through GetPattern clears the source's pattern-triangle cache flag.
        /// </summary>
        public Creature(Creature c)
        {
            segments = new List<CreatureSegment>();
            patterns = new List<Pattern>();

            for (int i = 0; i < c.NumSegments; i++)
            {
                segments.Add(new CreatureSegment(c.GetSegment(i)));
            }

            for (int i = 0; i < c.NumPatterns; i++)
            {
                patterns.Add(c.GetPattern(i).CopyPattern());
            }

            renderMode = c.Render;
            segmentMode = c.SegmentMode;

            constrainAngle = c.constrainAngle;
            drawPatterns = c.drawPatterns;
            SplineSamples = c.SplineSamples;
            outlineSamplesPerLength = c.OutlineSamplesPerLength;

            creatureColor = c.creatureColor;

            drawOutline = c.DoDrawOutline;

            ConstructRadiiSpline();
            CalculateCreatureLength();
            MoveCreature(segments[0].position, 0);
        }

        /// <summary>
        /// Empty hook for subclasses to override.
        /// </summary>
        public virtual void Update()
        {

        }

        /// <summary>
        /// Places segment seg at position and propagates outward, first toward the head (seg-1 down
        /// to 0), then toward the tail, fitting each segment to the neighbour already placed. For
        /// example, with segments at x = 0, 60 and 120 and links of 60, moving segment 0 to (-30,0)
        /// pulls segment 1 to (30,0) and segment 2 to (90,0).
        /// </summary>
        public void MoveCreature(Vector2 position, int seg)
        {
            // A new object replaces the old one, so a CreatureSegment reference obtained earlier
            // from GetSegment no longer belongs to the list.
            segments[seg] = new CreatureSegment(position, segments[seg].lengthToNext, segments[seg].radius);

            for (int i = seg - 1; i >= 0; i--)
            {
                if (constrainAngle)
                {
                    // The upper bound ensures segments[i + 2] exists, so the segment just before
                    // the tail side's anchor gets only the distance step.
                    if (i >= 0 && i < segments.Count - 2)
                    {
                        // Adjusted by MyFuncs.ConstrainAngle against the two segments already
                        // placed on the moved side, using CreatureSegment.minAngle and this link's
                        // length.
                        segments[i].position = MyFuncs.ConstrainAngle(segments[i].position, segments[i + 1].position, segments[i + 2].position, CreatureSegment.minAngle, segments[i].lengthToNext);
                    }
                }

                // The link length belongs to segments[i], the segment nearer the head.
                Vector2 constrainedPos = MyFuncs.ConstrainDistance(segments[i].position, segments[i + 1].position, segments[i].lengthToNext);

                // On a NaN result the call is repeated with the anchor nudged by a random point
                // scaled by 0.01, so the two points no longer start from the same spot.
                if (float.IsNaN(constrainedPos.X))
                    constrainedPos = MyFuncs.ConstrainDistance(segments[i].position, segments[i + 1].position + MyFuncs.RandomPoint() * 0.01f, segments[i].lengthToNext);

                segments[i].position = constrainedPos;
            }

            for (int i = seg + 1; i < segments.Count; i++)
            {
                if (constrainAngle)
                {
                    // i > 1 ensures segments[i - 2] exists; when seg is 1 or more, segments[seg -
                    // 1] was already placed by the head-side walk.
                    if (i > 1 && i < segments.Count)
                    {
                        segments[i].position = MyFuncs.ConstrainAngle(segments[i].position, segments[i - 1].position, segments[i - 2].position, CreatureSegment.minAngle, segments[i - 1].lengthToNext);
                    }
                }

                // The link is stored on the previous segment, the one nearer the head.
                Vector2 constrainedPos = MyFuncs.ConstrainDistance(segments[i].position, segments[i - 1].position, segments[i - 1].lengthToNext);

                if (float.IsNaN(constrainedPos.X))
                    constrainedPos = MyFuncs.ConstrainDistance(segments[i].position, segments[i - 1].position + MyFuncs.RandomPoint() * 0.01f, segments[i - 1].lengthToNext);

                segments[i].position = constrainedPos;
            }
        }

        /// <summary>
        /// Translates every centre by the same vector without constraints, so the shape is
        /// unchanged.
        /// </summary>
        public void ShiftCreature(Vector2 shift)
        {
            for (int i = 0; i < segments.Count; i++)
            {
                segments[i].position += shift;
            }
        }

        /// <summary>
        /// The body is drawn first, then the segment view, then the patterns, and finally the
        /// outline. The spline is rebuilt from the current centres on every call.
        /// </summary>
        public virtual void Draw()
        {
            // Built in every render mode because the patterns and the outline also follow it.
            Spline spline = new Spline(SegmentPositions());

            Game1.StartTimer("Draw Body");

            if (renderMode == RenderMode.LinearPoints)
            {
                DrawPoints();
            }
            else if (renderMode == RenderMode.Linear)
            {
                DrawLinear();
            }
            else if (renderMode == RenderMode.Spline)
            {
                DrawSpline(spline);
            }
            else if (renderMode == RenderMode.SplinePoints)
            {
                DrawSplinePoints(spline);
            }

            if (SegmentMode == SegmentView.Solid)
            {
                for (int i = 0; i < segments.Count; i++)
                {
                    ShapeBatch.Circle(segments[i].position, segments[i].radius, creatureColor);
                }
            }
            else if (SegmentMode == SegmentView.HeadTail)
            {
                ShapeBatch.Circle(segments[0].position, segments[0].radius, creatureColor);

                ShapeBatch.Circle(segments[^1].position, segments[^1].radius, creatureColor);
            }
            else if (SegmentMode == SegmentView.Outline)
            {
                HighlightAllSegments();
            }

            Game1.StopTimer("Draw Body");

            Game1.StartTimer("Draw Patterns");

            if (drawPatterns && patterns.Count > 0)
            {
                DrawPatterns(spline);
            }

            Game1.StopTimer("Draw Patterns");

            // The outline is drawn only for the creature the editor menu reports as selected.
            if (drawOutline && UI.EditorMenu.Instance.IsSelectedCreature(this))
                DrawOutline(spline);
        }

        /// <summary>
        /// Appends at the tail with default size. Adding a segment makes the old tail's
        /// lengthToNext count, so the length and the radii are recomputed before MoveCreature
        /// re-spaces the chain from the head.
        /// </summary>
        public void AddSegment(Vector2 pos)
        {
            segments.Add(new CreatureSegment(pos));

            CalculateCreatureLength();
            ConstructRadiiSpline();
            MoveCreature(segments[0].position, 0);
        }

        public void InsertSegment(int index, Vector2 pos)
        {
            segments.Insert(index, new CreatureSegment(pos));

            CalculateCreatureLength();
            ConstructRadiiSpline();
            MoveCreature(segments[0].position, 0);
        }

        public void InsertSegment(int index, Vector2 pos, float radius, float lengthToNext)
        {
            segments.Insert(index, new CreatureSegment(pos, lengthToNext, radius));

            CalculateCreatureLength();
            ConstructRadiiSpline();
            MoveCreature(segments[0].position, 0);
        }

        /// <summary>
        /// Removal is refused below four segments, so removing never leaves a creature with fewer
        /// than three.
        /// </summary>
        public void RemoveSegment(int index)
        {
            if (segments.Count < 4)
                return;

            segments.RemoveAt(index);

            CalculateCreatureLength();
            ConstructRadiiSpline();
            MoveCreature(segments[0].position, 0);
        }

        /// <summary>
        /// Returns 30 points spaced evenly by distance along the polyline, with unit normals in
        /// orthogonals. Inner normals use the difference between the two neighbouring points; the
        /// first and last use one-sided differences.
        /// </summary>
        Vector2[] LinearPoints(out Vector2[] orthogonals)
        {
            int rez = 30;
            Vector2[] points = new Vector2[rez];

            for (int i = 0; i < rez; i++)
            {
                points[i] = PointOnLine(i / (float)(rez - 1));
            }

            orthogonals = new Vector2[rez];

            for (int i = 1; i < points.Length - 1; i++)
            {
                Vector2 diff = points[i + 1] - points[i - 1];

                // Turning (x, y) into (-y, x) gives a perpendicular, so a difference of (10,0)
                // gives the normal (0,1).
                orthogonals[i] = Vector2.Normalize(new Vector2(-diff.Y, diff.X));
            }

            Vector2 firstLast = points[1] - points[0];

            orthogonals[0] = Vector2.Normalize(new Vector2(-firstLast.Y, firstLast.X));

            firstLast = points[^1] - points[^2];

            orthogonals[^1] = Vector2.Normalize(new Vector2(-firstLast.Y, firstLast.X));

            return points;
        }

        void DrawLinear()
        {
            Vector2[] points, orthogonals;
            points = LinearPoints(out orthogonals);
            mesh = CreateMesh(points, orthogonals);
            mesh.Draw(creatureColor);
        }

        /// <summary>
        /// Debug view showing the centre samples and the two edge points that CreateMesh would use
        /// at each sample.
        /// </summary>
        void DrawPoints()
        {
            Vector2[] points, orthogonals;
            points = LinearPoints(out orthogonals);

            for (int i = 0; i < points.Length; i++)
            {
                ShapeBatch.Circle(points[i], 6, Color.ForestGreen);

                // Both the points and the radius use the same 0..1 fraction, so the edge dots
                // match the mesh edges.
                float offsetMag = radiiSpline.SamplePoint(i / (float)(points.Length - 1));
                ShapeBatch.Circle(points[i] + orthogonals[i] * offsetMag, 4, Color.Red);
                ShapeBatch.Circle(points[i] - orthogonals[i] * offsetMag, 4, Color.Blue);
            }
        }

        /// <summary>
        /// Samples the spline parameter evenly, builds the strip mesh and caps both ends with
        /// semicircles facing along the spline's end angles.
        /// </summary>
        void DrawSpline(Spline spline)
        {
            Vector2[] points = new Vector2[splineSamples];
            Vector2[] orthogonals = new Vector2[splineSamples];

            for (int i = 0; i < splineSamples; i++)
            {
                points[i] = spline.SamplePoint(i / (float)(splineSamples - 1), out orthogonals[i]);
            }

            mesh = CreateMesh(points, orthogonals);

            mesh.Draw(creatureColor);

            ShapeBatch.SemiCircle(segments[^1].position, segments[^1].radius, spline.TailingAngle, creatureColor);
            ShapeBatch.SemiCircle(segments[0].position, segments[0].radius, spline.HeadingAngle, creatureColor);
        }

        void DrawSplinePoints(Spline spline)
        {
            for (int i = 0; i < splineSamples; i++)
            {
                Vector2 c, o;
                c = spline.SamplePoint(i / (float)(splineSamples - 1), out o);
                ShapeBatch.Circle(c, 6, Color.ForestGreen);

                float offsetMag = radiiSpline.SamplePoint(i / (float)(splineSamples - 1));
                ShapeBatch.Circle(c + o * offsetMag, 4, Color.Red);
                ShapeBatch.Circle(c - o * offsetMag, 4, Color.Blue);
            }
        }

        /// <summary>
        /// Combines the full pattern meshes once and keeps only their triangle indices, which later
        /// frames reuse with freshly combined vertices.
        /// </summary>
        void PatternTriangles()
        {
            Mesh combinedPattern = Pattern.CombinePatterns(patterns);

            patternTriangles = combinedPattern.Triangles.ToArray();

            correctPatternTriangles = true;
        }

        /// <summary>
        /// Pattern vertices are treated as X across the body and Y along it. Y is turned into a
        /// distance t along the body by adding each Y step, scaled by the radius at the previous t.
        /// For example, with t = 10, a radius of 20 there and a Y step of 0.5, t becomes 20. Each
        /// vertex is then rotated onto the spline normal, scaled by the local radius and moved onto
        /// the spline point.
        /// </summary>
        void DrawPatterns(Spline spline)
        {
            Mesh combinedPattern;

            if (savePatternTriangles)
            {
                if (!correctPatternTriangles)
                    PatternTriangles();

                combinedPattern = Pattern.CombinePatternsWithoutTris(patterns);

                combinedPattern.SetTriangles(patternTriangles);
            }
            else
            {
                combinedPattern = Pattern.CombinePatterns(patterns);
            }

            combinedPattern.Scale(2f);

            Vector2[] v = combinedPattern.Vertices.ToArray();
            float[] t = new float[v.Length];

            // The walk starts from the absolute Y of the last vertex, so the result depends on
            // vertex order.
            t[0] = MathF.Abs(v[^1].Y);

            for (int i = 1; i < t.Length; i++)
            {
                // Once the running distance passes the body length, every later entry is marked
                // NaN.
                if (t[i - 1] / radiiSpline.Length > 1f)
                    t[i] = float.NaN;
                else
                    t[i] = t[i - 1] + (v[i].Y - v[i - 1].Y) * radiiSpline.SamplePoint(t[i - 1] / radiiSpline.Length);
            }

            for (int i = 0; i < v.Length; i++)
            {
                // Vertices beyond the tail are written as NaN instead of being placed on the body.
                if (float.IsNaN(t[i]) || t[i] / radiiSpline.Length > 1f)
                {
                    combinedPattern.Vertices[i] = new Vector2(float.NaN, float.NaN);
                    continue;
                }

                float Y = t[i] / radiiSpline.Length;

                Vector2 deriv = spline.CalculateSplineDeriv(Y);

                // Y has already been used through t, so only the across-body X offset is rotated.
                v[i].Y = 0;

                // The spline derivative turned by 90 degrees gives the body normal at this point.
                float angle = MyFuncs.VectorToAngle(new Vector2(-deriv.Y, deriv.X), true);

                combinedPattern.Vertices[i] = MyFuncs.RotateVector(v[i], angle);

                // Scaled by the same radius that CreateMesh offsets the mesh edges by at this
                // fraction.
                combinedPattern.Vertices[i] *= radiiSpline.SamplePoint(Y);

                combinedPattern.Vertices[i] += spline.SamplePoint(Y);
            }

            combinedPattern.Draw(patternColor);
        }

        /// <summary>
        /// Both overloads check DoDrawOutline, so the check also holds when the coloured overload
        /// is called directly.
        /// </summary>
        void DrawOutline(Spline spline)
        {
            if (DoDrawOutline)
            {
                DrawOutline(spline, outlineColor);
            }
        }

        /// <summary>
        /// Draws outlined caps at both ends, then joins consecutive spline samples on each side,
        /// offset by the radius. The sample count is (int)(outlineSamplesPerLength ×
        /// creatureLength) / 2 + 1, so a length of 300 gives 151 samples, while a length under 2
        /// gives one sample and only the caps.
        /// </summary>
        void DrawOutline(Spline spline, Color color)
        {
            if (!DoDrawOutline)
                return;

            ShapeBatch.SemiCircleOutline(segments[^1].position, segments[^1].radius, spline.TailingAngle, outlineWidth, color);
            ShapeBatch.SemiCircleOutline(segments[0].position, segments[0].radius, spline.HeadingAngle, outlineWidth, color);

            Vector2 lastLocation, lastOrth;
            lastLocation = spline.SamplePoint(0, out lastOrth);
            int samples = ((int)(outlineSamplesPerLength * creatureLength) / 2) + 1;

            for (int i = 1; i < samples; i++)
            {
                Vector2 location, orth;
                location = spline.SamplePoint(i / (float)(samples - 1), out orth);

                float offset = radiiSpline.SamplePoint(i / (float)(samples - 1));

                // Both ends of each side line use the current sample's radius.
                ShapeBatch.Line(location + orth * offset, lastLocation + lastOrth * offset, outlineWidth, color);

                ShapeBatch.Line(location - orth * offset, lastLocation - lastOrth * offset, outlineWidth, color);

                lastLocation = location;
                lastOrth = orth;
            }
        }

        /// <summary>
        /// Length-weighted mean in which each segment's radius covers its following link and the
        /// tail is excluded: radii 20 and 30 over links 60 and 40 give (1200 + 1200) / 100 = 24.
        /// With one segment, creatureLength is 0 and the float result is NaN.
        /// </summary>
        public float AverageRadius()
        {
            float averageRadius = 0;

            for (int i = 0; i < segments.Count - 1; i++)
            {
                averageRadius += segments[i].radius * segments[i].lengthToNext;
            }

            return averageRadius / creatureLength;
        }

        public void CalculateCreatureLength()
        {
            creatureLength = 0;

            for (int i = 0; i < segments.Count - 1; i++)
                creatureLength += segments[i].lengthToNext;
        }

        /// <summary>
        /// Maps t in 0..1 to a point at that fraction of creatureLength along the polyline. With
        /// links of 60 and 40, t = 0.8 targets 80: the first link ends at 60, so the point lies
        /// halfway along the second link. The walk measures actual centre distances, while the
        /// target uses the stored link lengths.
        /// </summary>
        Vector2 PointOnLine(float t)
        {
            float test = 0;

            // The clamp and the endpoint returns stop the walk from running past the last link.
            t = MathHelper.Clamp(t, 0, 1);

            if (t == 0)
            {
                return segments[0].position;
            }
            else if (t == 1)
            {
                return segments[^1].position;
            }

            int segment = 0;

            while (test + Vector2.Distance(segments[segment].position, segments[segment + 1].position) < t * creatureLength)
            {
                test += Vector2.Distance(segments[segment].position, segments[segment + 1].position);

                segment++;
            }

            return Vector2.Lerp(segments[segment].position, segments[segment + 1].position, (((t * creatureLength) - test) / (Vector2.Distance(segments[segment].position, segments[segment + 1].position))));
        }

        /// <summary>
        /// Makes two vertices per point, the + normal edge at the even index and the - normal edge
        /// at the odd index, and two triangles per quad. At p = 0 these are (0,2,3) and (0,1,3), so
        /// n points give 2n vertices and 6(n-1) indices.
        /// </summary>
        protected Mesh CreateMesh(Vector2[] points, Vector2[] orthogonals)
        {
            Vector2[] vertices = new Vector2[2 * points.Length];
            int[] tris = new int[3 * (2 * (points.Length - 1))];

            for (int p = 0; p < points.Length; p++)
            {
                float offsetMag = radiiSpline.SamplePoint(p / (float)(points.Length - 1));

                vertices[p * 2] = points[p] + orthogonals[p] * offsetMag;
                vertices[p * 2 + 1] = points[p] - orthogonals[p] * offsetMag;

                if (p != points.Length - 1)
                {
                    //Vert 0
                    tris[p * 6] = p * 2;

                    //Vert 2
                    tris[p * 6 + 1] = p * 2 + 2;

                    //Vert 3
                    tris[p * 6 + 2] = p * 2 + 3;


                    //Vert 0
                    tris[p * 6 + 3] = p * 2;

                    //Vert 1
                    tris[p * 6 + 4] = p * 2 + 1;

                    //Vert 3
                    tris[p * 6 + 5] = p * 2 + 3;
                }
            }

            return new Mesh(vertices, tris);
        }

        Vector2[] SegmentPositions()
        {
            Vector2[] segPos = new Vector2[segments.Count];

            for (int i = 0; i < segments.Count; i++)
            {
                segPos[i] = segments[i].position;
            }

            return segPos;
        }

        /// <summary>
        /// Returns the lowest-index segment whose circle contains the point, or -1, so where
        /// circles overlap the one nearer the head wins.
        /// </summary>
        public int MouseOnSegment(Vector2 mousePos)
        {
            for (int i = 0; i < segments.Count; i++)
            {
                if (Vector2.Distance(mousePos, segments[i].position) <= segments[i].radius)
                {
                    return i;
                }
            }

            return -1;
        }

        /// <summary>
        /// Adding this to a later mouse position gives the centre that keeps the same grab point.
        /// </summary>
        public Vector2 MouseOffset(Vector2 mousePos, int seg)
        {
            return segments[seg].position - mousePos;
        }

        public Vector2 SegmentPosition(int seg)
        {
            return segments[seg].position;
        }

        /// <summary>
        /// x is the cumulative link length and y the radius: radii 25, 30 and 20 with links 60 and
        /// 40 give (0,25), (60,30) and (100,20).
        /// </summary>
        public void ConstructRadiiSpline()
        {
            Vector2[] points = new Vector2[segments.Count];
            float length = 0;

            for (int i = 0; i < points.Length; i++)
            {
                points[i] = new Vector2(length, segments[i].radius);
                length += segments[i].lengthToNext;
            }

            radiiSpline = new SingleSpline(points);
        }

        /// <summary>
        /// Maps MyFuncs.RandomFloat() linearly onto minSize..maxSize and truncates to two decimals;
        /// positions and length are unaffected, so only the radii are rebuilt.
        /// </summary>
        public void RandomizeSegmentSizes(float minSize, float maxSize)
        {
            for (int i = 0; i < segments.Count; i++)
            {
                segments[i].radius = MyFuncs.Truncate(MyFuncs.RandomFloat() * (maxSize - minSize) + minSize, 2);
            }

            ConstructRadiiSpline();
        }

        /// <summary>
        /// After drawing new link lengths, the head is moved to the origin and the chain is
        /// re-spaced; the radii spline and length are then rebuilt, because both depend on the
        /// links.
        /// </summary>
        public void RandomizeSegmentLengths(float minLength, float maxLength)
        {
            for (int i = 0; i < segments.Count; i++)
            {
                segments[i].lengthToNext = MyFuncs.Truncate(MyFuncs.RandomFloat() * (maxLength - minLength) + minLength, 2);
            }

            MoveCreature(Vector2.Zero, 0);

            ConstructRadiiSpline();

            CalculateCreatureLength();
        }

        /// <summary>
        /// Outlines the circle of the given segment in the shared highlight colour and width.
        /// </summary>
        public void HighlightSegment(int segment)
        {
            ShapeBatch.CircleOutline(segments[segment].position, segments[segment].radius, segmentHighlightWidth, segmentHighlightColor);
        }

        public void HighlightSegment(int segment, Color color)
        {
            ShapeBatch.CircleOutline(segments[segment].position, segments[segment].radius, segmentHighlightWidth, color);
        }

        public void HighlightAllSegments()
        {
            HighlightAllSegments(segmentHighlightColor);
        }

        public void HighlightAllSegments(Color color)
        {
            for (int i = 0; i < segments.Count; i++)
            {
                ShapeBatch.CircleOutline(segments[i].position, segments[i].radius, segmentHighlightWidth, color);
            }
        }

        /// <summary>
        /// Each pattern mutation clears the cache flag, so the next cached draw recomputes the
        /// triangles.
        /// </summary>
        public void AddPattern(Pattern p)
        {
            patterns.Add(p);
            correctPatternTriangles = false;
        }

        public void InsertPattern(int index, Pattern p)
        {
            patterns.Insert(index, p);
            correctPatternTriangles = false;
        }

        public void RemovePattern(int index)
        {
            patterns.RemoveAt(index);
            correctPatternTriangles = false;
        }

        public CreatureSegment GetSegment(int index)
        {
            return segments[index];
        }

        /// <summary>
        /// Clears the cache flag because the caller may edit the returned Pattern.
        /// </summary>
        public Pattern GetPattern(int index)
        {
            correctPatternTriangles = false;

            return patterns[index];
        }

        public void SetPattern(int index, Pattern p)
        {
            patterns[index] = p;
            correctPatternTriangles = false;
        }

        /// <summary>
        /// The first segment stays put, and each later segment is placed lengthToNext after its
        /// predecessor along +Y, or -Y when startTop is false. No angle check is applied.
        /// </summary>
        public void Verticalize(bool startTop)
        {
            Vector2 dir = startTop ? Vector2.UnitY : -Vector2.UnitY;

            for (int i = 1; i < segments.Count; i++)
            {
                segments[i].position = segments[i - 1].position + dir * segments[i - 1].lengthToNext;
            }
        }

        public void Verticalize()
        {
            Verticalize(true);
        }

        /// <summary>
        /// Same as Verticalize but along +X, or -X when startLeft is false.
        /// </summary>
        public void Horizontalize(bool startLeft)
        {
            Vector2 dir = startLeft ? Vector2.UnitX : -Vector2.UnitX;

            for (int i = 1; i < segments.Count; i++)
            {
                segments[i].position = segments[i - 1].position + dir * segments[i - 1].lengthToNext;
            }
        }

        public void Horizontalize()
        {
            Horizontalize(true);
        }

        /// <summary>
        /// Straightened extent including the end caps: links of 60 and 40 with head and tail radii
        /// of 25 and 20 give 145.
        /// </summary>
        public float VerticalCreatureLength()
        {
            float length = 0;

            for (int i = 0; i < segments.Count - 1; i++)
            {
                length += segments[i].lengthToNext;
            }

            length += segments[0].radius + segments[^1].radius;

            return length;
        }

        /// <summary>
        /// Positions are not touched, so the spacing matches the new link lengths only after the
        /// next MoveCreature.
        /// </summary>
        public void ScaleCreature(float scalar)
        {
            for (int i = 0; i < segments.Count; i++)
            {
                segments[i].radius *= scalar;
                segments[i].lengthToNext *= scalar;
            }

            CalculateCreatureLength();
            ConstructRadiiSpline();
        }

        /// <summary>
        /// Starts from 0, so a creature without segments reports 0.
        /// </summary>
        public float MaxRadius()
        {
            float max = 0;

            for (int i = 0; i < segments.Count; i++)
            {
                max = MathHelper.Max(max, segments[i].radius);
            }

            return max;
        }

    }
}
