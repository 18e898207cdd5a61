/*
 * Holds a 2D triangle mesh as a vertex list plus a flat index list, where each run of three
 * indices forms one triangle, and draws it through ShapeBatch with an optional offset, fill color
 * and outline. Vertices can be scaled about the origin or translated in place, and Verify checks
 * the index list. The list constructor and SetMesh keep the lists they are given instead of
 * copying them, so those lists stay shared with their source.
 */
using Microsoft.Xna.Framework;
using ShapeUtils;
using System.Collections.Generic;
using System.Linq;

namespace Fish
{
    internal class Mesh
    {
        private List<Vector2> vertices;
        private List<int> triangles;
        private bool drawTriangleOutline;
        private Color outlineColor = Color.Aquamarine;

        public List<Vector2> Vertices { get => vertices; }
        public List<int> Triangles { get => triangles; }
        public bool DrawTriangleOutline { get { return drawTriangleOutline; } set { drawTriangleOutline = value; } }
        public Color OutlineColor { get { return outlineColor; } set { outlineColor = value; } }

        public Mesh()
        {
            vertices = new List<Vector2>();
            triangles = new List<int>();
        }

        /// <summary>
        /// Keeps the given lists themselves, so later edits by either side show in both; the array
        /// overload builds new lists instead.
        /// </summary>
        public Mesh(List<Vector2> _vertices, List<int> _triangles)
        {
            vertices = _vertices;
            triangles = _triangles;
        }

        public Mesh(Vector2[] _vertices, int[] _triangles)
        {
            vertices = _vertices.ToList();
            triangles = _triangles.ToList();
        }

        public void Draw()
        {
            Draw(Vector2.Zero, Color.White);
        }

        public void Draw(Color col)
        {
            Draw(Vector2.Zero, col);
        }

        public void Draw(Vector2 offset)
        {
            Draw(offset, Color.White);
        }

        /// <summary>
        /// Checks only that the index count is a multiple of three, not the index range; an index
        /// outside Vertices makes the list indexer throw, so run Verify first when the indices are
        /// built elsewhere.
        /// </summary>
        public void Draw(Vector2 offset, Color col)
        {
            if (Triangles.Count % 3 != 0) return; // not good polygon

            for (int i = 0; i < Triangles.Count; i += 3)
            {
                // A triangle is skipped when the X of any of its three vertices is NaN; only X is
                // tested.
                if (!float.IsNaN(Vertices[Triangles[i]].X) && !float.IsNaN(Vertices[Triangles[i + 1]].X) && !float.IsNaN(Vertices[Triangles[i + 2]].X))
                {
                    ShapeBatch.Triangle(Vertices[Triangles[i]] + offset, Vertices[Triangles[i + 1]] + offset, Vertices[Triangles[i + 2]] + offset, col);
                    if (DrawTriangleOutline)
                    {
                        ShapeBatch.TriangleOutline(Vertices[Triangles[i]] + offset, Vertices[Triangles[i + 1]] + offset, Vertices[Triangles[i + 2]] + offset, OutlineColor);
                    }
                }
            }
        }

        /// <summary>
        /// Takes the other mesh's lists rather than copies of them, so later edits through either
        /// mesh affect both.
        /// </summary>
        public void SetMesh(Mesh mesh)
        {
            vertices = mesh.Vertices;
            triangles = mesh.Triangles;
        }

        public void AddPoint(Vector2 point)
        {
            Vertices.Add(point);
        }

        public void SetVertices(Vector2[] points)
        {
            vertices = points.ToList();
        }

        public void AddTriangle(int p1, int p2, int p3)
        {
            Triangles.Add(p1);
            Triangles.Add(p2);
            Triangles.Add(p3);
        }

        public void SetTriangles(int[] tris)
        {
            triangles = tris.ToList();
        }

        /// <summary>
        /// Scales about the origin: (10, 20) times 2 becomes (20, 40), and the two-factor overload
        /// with 2 and 0.5 turns it into (20, 10).
        /// </summary>
        public void Scale(float multiplier)
        {
            for (int i = 0; i < Vertices.Count; i++)
            {
                vertices[i] *= multiplier;
            }
        }
        public void Scale(float multX, float multY)
        {
            for (int i = 0; i < Vertices.Count; i++)
            {
                vertices[i] = new Vector2(vertices[i].X*multX, vertices[i].Y*multY);
            }
        }

        public void Translate(Vector2 translation)
        {
            for (int i = 0; i < Vertices.Count; i++)
            {
                vertices[i] += translation;
            }
        }

        /// <summary>
        /// Returns false at the first bad triangle: an index repeated within its triple, an index
        /// at or past Vertices.Count, or a negative index. An empty index list passes.
        /// </summary>
        public bool Verify()
        {
            if (Triangles.Count % 3 != 0) return false; // not good polygon
            for (int i = 0; i < Triangles.Count; i += 3)
            {
                if ((Triangles[i] == Triangles[i + 1] || Triangles[i] == Triangles[i + 2]) || Triangles[i + 1] == Triangles[i + 2])
                {
                    return false;
                }
                if (Triangles[i] >= Vertices.Count || Triangles[i + 1] >= Vertices.Count || Triangles[i + 2] >= Vertices.Count)
                {
                    return false;
                }
                if (Triangles[i] < 0 || Triangles[i + 1] < 0 || Triangles[i + 2] < 0)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Runs the same checks in the same order, setting code to 4 when the count is not a
        /// multiple of three, 1 for a repeated index, 2 for an index that is too large and 3 for a
        /// negative one; code stays 0 on success.
        /// </summary>
        public bool Verify(out int code)
        {
            code = 0;
            if (Triangles.Count % 3 != 0) { code = 4; return false; } // not good polygon
            for (int i = 0; i < Triangles.Count; i += 3)
            {
                if ((Triangles[i] == Triangles[i + 1] || Triangles[i] == Triangles[i + 2]) || Triangles[i + 1] == Triangles[i + 2])
                {
                    code = 1;
                    return false;
                }
                if (Triangles[i] >= Vertices.Count || Triangles[i + 1] >= Vertices.Count || Triangles[i + 2] >= Vertices.Count)
                {
                    code = 2;
                    return false;
                }
                if (Triangles[i] < 0 || Triangles[i + 1] < 0 || Triangles[i + 2] < 0)
                {
                    code = 3;
                    return false;
                }
            }
            return true;
        }
    }

}
