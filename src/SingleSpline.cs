/*
 * Fits a one-dimensional cubic spline that gives Y as a function of X through the control points.
 * The constructor solves one linear system for all segment coefficients. Segment lengths are X
 * spans, so X values are expected to increase. Sampling maps a global t in [0,1] straight onto
 * that X range, finds the segment and evaluates its cubic.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using System;

namespace Fish
{
    internal class SingleSpline
    {
        Vector2[] controlPoints;
        float[] coefficients;
        float length;
        float[] segmentLengths;
        int samples = 1000;
        public int Segments { get => controlPoints.Length - 1; }
        public SingleSpline(Vector2[] _controlPoints)
        {
            controlPoints = _controlPoints;
            CalculateCoefficients();
            CalculateCurveLength();
        }
        public float Length { get => length; }
        /// <summary>
        /// The unknowns are b, c and d for each segment of y = a + b t + c t² + d t³, with a fixed
        /// at the segment's starting Y. The rows set zero slope at both ends, make each segment end
        /// at the next point's value, and match slope and curvature at every join. The joins are
        /// scaled by the ratio of neighbouring X spans, since t runs over each segment's own span.
        /// Example: points (0,0) and (10,4) give b=0, c=12 and d=-8, so y(0.5)=2.
        /// </summary>
        public void CalculateCoefficients()
        {
            int ACount = controlPoints.Length - 1;
            LightweightMatrixCSharp.MatrixD A = new LightweightMatrixCSharp.MatrixD(ACount * 3, ACount * 3);
            LightweightMatrixCSharp.MatrixD B = new LightweightMatrixCSharp.MatrixD(ACount * 3, 1);

            A[0, 0] = 1;
            B[0, 0] = 0;
            B[ACount * 3 - 1, 0] = 0;
            B[1, 0] = controlPoints[0].Y;

            for (int i = 0; i < ACount; i++)
            {
                A[i * 3 + 1, i * 3] = 1;
                A[i * 3 + 1, i * 3 + 1] = 1;
                A[i * 3 + 1, i * 3 + 2] = 1;
                B[i * 3 + 1, 0] = controlPoints[i + 1].Y - controlPoints[i].Y;
                A[i * 3 + 2, i * 3] = 1;
                A[i * 3 + 2, i * 3 + 1] = 2;
                A[i * 3 + 2, i * 3 + 2] = 3;
                if (i != ACount - 1)
                {
                    // Slope match in X: this segment's b+2c+3d must equal the next segment's b
                    // times Δx_i/Δx_{i+1}. Consecutive X values must differ.
                    A[i * 3 + 2, i * 3 + 3] = -(controlPoints[i + 1].X - controlPoints[i].X) / (controlPoints[i + 2].X - controlPoints[i + 1].X);
                    B[i * 3 + 2, 0] = 0;
                }
                if (i != ACount - 1)
                {
                    A[i * 3 + 3, i * 3 + 1] = 2;
                    A[i * 3 + 3, i * 3 + 2] = 3 * 2;
                    // Curvature match uses the square of the same span ratio.
                    A[i * 3 + 3, i * 3 + 4] = -2 * MathF.Pow((controlPoints[i + 1].X - controlPoints[i].X) / (controlPoints[i + 2].X - controlPoints[i + 1].X), 2);
                }
            }

            LightweightMatrixCSharp.MatrixD coefficients = A.Invert() * B;

            this.coefficients = new float[ACount * 4];
            for (int i = 0; i < ACount; i++)
            {
                this.coefficients[i * 4] = controlPoints[i].Y;
                this.coefficients[i * 4 + 1] = (float)coefficients[i * 3, 0];
                this.coefficients[i * 4 + 2] = (float)coefficients[i * 3 + 1, 0];
                this.coefficients[i * 4 + 3] = (float)coefficients[i * 3 + 2, 0];
            }
        }
        /// <summary>
        /// Example: X values 0, 10 and 30 with t=0.5 give a distance of 15. Segment 0 ends at 10,
        /// so segment 1 is picked with local t (15-10)/20 = 0.25.
        /// </summary>
        public float SamplePoint(float t)
        {
            if (t > 1 || t < 0)
                throw new ArgumentException("t must be between 0 and 1. ");
            if (t == 0)
                return controlPoints[0].Y;
            else if (t == 1)
                return controlPoints[controlPoints.Length - 1].Y;
            else
            {
                float dist = length * t;
                int seg = 0;
                float distSum = segmentLengths[0];
                while (distSum < dist)
                {
                    seg++;
                    distSum += segmentLengths[seg];
                }
                float segT = (dist - (distSum - segmentLengths[seg])) / segmentLengths[seg];
                return CalculateSplinePoint(seg, segT);
            }
        }
        /// <summary>
        /// Returns the segment index plus the local fraction as one float. For t=1 it returns a
        /// value just below Segments, so the integer part stays on the last segment.
        /// </summary>
        private float GetSegFromT(float t)
        {
            if (t == 0)
                return 0;
            else if (t == 1)
                return Segments - 1e-6f;
            else
            {
                float dist = length * t;
                int seg = 0;
                float distSum = segmentLengths[0];
                while (distSum < dist)
                {
                    seg++;
                    distSum += segmentLengths[seg];
                }
                float segT = (dist - (distSum - segmentLengths[seg])) / segmentLengths[seg];
                return seg + segT;
            }
        }
        public float SamplePoint(int segment, float t)
        {
            if (t > 1 || t < 0)
                throw new ArgumentException("t must be between 0 and 1. ");
            if (t == 0)
                return controlPoints[segment].Y;
            else if (t == 1)
                return controlPoints[segment+1].Y;
            else
                return CalculateSplinePoint(segment, t);
        }
        /// <summary>
        /// Lengths are plain X spans, not arc lengths, so SamplePoint spaces samples evenly in X.
        /// </summary>
        private void CalculateCurveLength()
        {
            length = 0;
            segmentLengths = new float[controlPoints.Length - 1];
            for (int i = 0; i < controlPoints.Length - 1; i++)
            {
                float segLength = controlPoints[i + 1].X - controlPoints[i].X;
                segmentLengths[i] = segLength;
                length += segLength;
            }
        }
        public float CalculateSplinePoint(int segment, float t)
        {
            return coefficients[segment * 4] + coefficients[segment * 4 + 1] * t + coefficients[segment * 4 + 2] * t * t + coefficients[segment * 4 + 3] * t * t * t;
        }
        public float CalculateSplinePoint(float t)
        {
            float seg = GetSegFromT(t);
            int r = (int)seg;
            seg -= r;
            return coefficients[r * 4] + coefficients[r * 4 + 1] * seg + coefficients[r * 4 + 2] * seg * seg + coefficients[r * 4 + 3] * seg * seg * seg;
        }
        /// <summary>
        /// This is the derivative with respect to the local t, not X. Divide by the segment's X
        /// span to get dy/dx.
        /// </summary>
        public float CalculateSplineDeriv(int segment, float t)
        {
            return coefficients[segment * 4 + 1] + 2 * coefficients[segment * 4 + 2] * t + 3 * coefficients[segment * 4 + 3] * t * t;
        }
    }
}
