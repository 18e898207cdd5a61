using Microsoft.Xna.Framework;
using ShapeUtils;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Fish.Patterns
{
    abstract class Pattern
    {
        public static Mesh CombinePatterns(Pattern[] patterns)
        {
            return CombinePatterns(patterns.ToList<Pattern>());
        }

        public static Mesh CombinePatterns(List<Pattern> patterns)
        {
            List<Vector2> newPoints = new();
            List<int> newTriangles = new();

            int point_i = 0;
            float yOffset = 0;

            for (int i=0; i<patterns.Count; i++)
            {
                for (int j=0; j<patterns[i].points.Length; j++)
                {
                    newPoints.Add(patterns[i].points[j] + Vector2.UnitY * yOffset);
                }

                for (int j=0; j<patterns[i].triangles.Length; j++)
                {
                    newTriangles.Add(patterns[i].triangles[j] + point_i);
                }

                point_i += patterns[i].points.Length; 
                
                if (i != patterns.Count-1) yOffset += patterns[i].LowestY - patterns[i+1].HighestY;
            }

            var sortedPoints = newPoints.OrderBy(o => o.Y).ToList();

            //convert the previous triangles so that they work with the sorted point array
            //This is necesssary as the triangle array refers to the index in the point array,
            //so an index of 5 (the pattern points we are connecting) will change if new entries are added
            //to the triangles. This changes the index of the 5, pointer 5, to the new index.
            //Example step 1 (simplified triangle connection)
            //          Point            5 ...    10 ...    0
            //            i                              
            //          Point            9 ...    10 ...    0
            //            i                              
            //    Triangle (i, i+1, i+2)
            var outputTriangles = new List<int>();
            for (int i=0; i<newTriangles.Count; i++)
            {
                //set the new index at the triangle pointer equal to the index of the point the pointer is referncing.
                outputTriangles.Add(sortedPoints.IndexOf(newPoints[newTriangles[i]]));
            }

            return new Mesh(sortedPoints, outputTriangles);
        }

        //nearly the same as the other combine pattern method but triangles are excluded
        public static Mesh CombinePatternsWithoutTris(List<Pattern> patterns)
        {
            List<Vector2> newPoints = new();

            float yOffset = 0;

            for (int i=0; i<patterns.Count; i++)
            {
                for (int j=0; j<patterns[i].points.Length; j++)
                {
                    newPoints.Add(patterns[i].points[j] + Vector2.UnitY * yOffset);
                }

                if (i != patterns.Count-1) yOffset += patterns[i].LowestY - patterns[i+1].HighestY;
            }

            var sortedPoints = newPoints.OrderBy(o => o.Y).ToList();

            Mesh mesh = new Mesh();
            mesh.SetVertices(sortedPoints.ToArray());

            return mesh;
        }

        protected Mesh mesh;
        public bool flipVertical = false;
        public bool flipHorizontal = false;
        public float Length { get; protected set; }
        public float HighestY { get; protected set; }
        public float LowestY { get; protected set; }
        public Color color = Color.Coral;
        public Vector2[] points;
        public int[] triangles;

        public bool topConnection = false;
        public Vector2 topConnection1;
        public Vector2 topConnection2;

        public bool botConnection = false;
        public Vector2 botConnection1;
        public Vector2 botConnection2;

        public abstract Mesh GetMesh();

        public void Draw()
        {
            mesh.Draw(color);
        }

        public float VertexDistance(float yValue)
        {
            return MathF.Abs(yValue - LowestY);
        }

        public abstract Pattern CopyPattern();
    }
}
