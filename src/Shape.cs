/*
 * Makes small meshes: a fixed three-point triangle and regular polygons built as a fan of
 * triangles around a centre vertex.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;

namespace Fish
{
    internal class Shape
    {
        public static Mesh Triangle
        {
            get => new Mesh(
                new List<Vector2>() { new Vector2(0, -1), new Vector2(0.7071f, 0.7071f), new Vector2(-0.7071f, 0.7071f) },
                new List<int>() { 0, 1, 2 });
        }

        /// <summary>
        /// Vertex 0 is the centre. Edge vertices 1 to points start at angle -π/2 and step by
        /// 2π/points. Example: 4 points give triangles (0,1,2), (0,2,3), (0,3,4) and the closing
        /// (0,4,1).
        /// </summary>
        public static Mesh RegularShape(int points, float radius)
        {
            Mesh mesh = new Mesh();
            if (points < 3)
            {
                throw new ArgumentException("A shape must have at least 3 points.");
            }
            mesh.AddPoint(new Vector2(0));
            float angle = -MathF.PI / 2;
            for (int i = 1; i <= points; i++)
            {
                mesh.AddPoint(new Vector2(MathF.Cos(angle) * radius, MathF.Sin(angle) * radius));
                angle += 2 * MathF.PI / points;
                if(i != 1)
                {
                    mesh.AddTriangle(0, i - 1, i);
                }
            }
            mesh.AddTriangle(0, points, 1);
            return mesh;
        }
    }
}
