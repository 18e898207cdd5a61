/*
 * Fits a two-dimensional cubic spline through the control points, solving x(t) and y(t) as
 * separate cubics for each segment. The constructor solves the coefficients first and then
 * measures each segment's arc length from chords, so this order matters. SamplePoint and
 * GetSegFromT turn a global t in [0,1] into a segment and a local t by walking those lengths. The
 * derivative methods give tangents, which the second SamplePoint overload turns into unit normals.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using System;

namespace Fish
{
    internal class Spline
    {
        Vector2[] controlPoints;
        /// <summary>
        /// Four coefficients per segment, constant term first: x = c0 + c1 t + c2 t² + c3 t³ for
        /// local t in [0,1].
        /// </summary>
        float[] xCoefficients;
        float[] yCoefficients;
        float length;
        float[] segmentLengths;
        /// <summary>
        /// Number of chords summed per segment when measuring arc length.
        /// </summary>
        int samples = 1000;
        public int Segments { get => controlPoints.Length - 1; }
        /// <summary>
        /// Tangent at the start. CalculateSplineDeriv moves t=0 to 0.00001 because the end
        /// derivative is solved to zero, so the vector is tiny but its direction can be used.
        /// </summary>
        public Vector2 Heading
        {
            get
            {
                return CalculateSplineDeriv(0, 0);
            }
        }
        /// <summary>
        /// Signed angle of the start tangent from the x axis, using the two-vector signed rule in
        /// MyFuncs.
        /// </summary>
        public float HeadingAngle
        {
            get
            {
                return MyFuncs.VectorToAngle(Heading, true);
            }
        }
        public Vector2 Tailing
        {
            get
            {
                return CalculateSplineDeriv(Segments-1, 1);
            }
        }
        /// <summary>
        /// Adding π turns the angle so it points back out of the path from its last point.
        /// </summary>
        public float TailingAngle
        {
            get
            {
                return MyFuncs.VectorToAngle(Tailing, true) + MathF.PI;
            }
        }
        public Spline(Vector2[] _controlPoints)
        {
            controlPoints = _controlPoints;
            CalculateCoefficients();
            CalculateCurveLength();
        }
        public float Length { get => length; }
        /// <summary>
        /// Same system as the one-dimensional spline, but with equal parameter spans. For each
        /// segment b+c+d equals the change in the coordinate, b+2c+3d equals the next segment's b,
        /// and 2c+6d equals the next segment's 2c. The first segment has b=0 and the last has
        /// b+2c+3d=0. A and B hold the same rows; B is solved against the x changes and A against
        /// the y changes. Example: one segment from (0,0) to (10,4) gives x = 30t² - 20t³ and y =
        /// 12t² - 8t³.
        /// </summary>
        public void CalculateCoefficients()
        {
            int ACount = controlPoints.Length-1;
            LightweightMatrixCSharp.MatrixD A = new LightweightMatrixCSharp.MatrixD(ACount * 3, ACount * 3);
            LightweightMatrixCSharp.MatrixD B = new LightweightMatrixCSharp.MatrixD(ACount * 3, ACount * 3);
            LightweightMatrixCSharp.MatrixD Bx = new LightweightMatrixCSharp.MatrixD(ACount * 3, 1);
            LightweightMatrixCSharp.MatrixD By = new LightweightMatrixCSharp.MatrixD(ACount * 3, 1);

            A[0, 0] = 1;
            B[0, 0] = 1;
            Bx[0, 0] = 0;
            By[0, 0] = 0;
            Bx[ACount*3-1, 0] = 0;
            By[ACount * 3 - 1, 0] = 0;

            for(int i = 0; i < ACount; i++)
            {
                A[i * 3 + 1, i * 3] = 1;
                A[i*3+1, i*3 + 1] = 1;
                A[i *3+1, i*3 + 2] = 1;
                B[i * 3 + 1, i * 3] = 1;
                B[i * 3 + 1, i * 3 + 1] = 1;
                B[i * 3 + 1, i * 3 + 2] = 1;
                Bx[i * 3 + 1, 0] = controlPoints[i + 1].X - controlPoints[i].X;
                By[i * 3 + 1, 0] = controlPoints[i + 1].Y - controlPoints[i].Y;
                A[i * 3 + 2, i * 3] = 1;
                A[i * 3 + 2, i * 3 + 1] = 2;
                A[i * 3 + 2, i * 3 + 2] = 3;
                B[i * 3 + 2, i * 3] = 1;
                B[i * 3 + 2, i * 3 + 1] = 2;
                B[i * 3 + 2, i * 3 + 2] = 3;
                if (i != ACount - 1) { 
                A[i * 3 + 2, i * 3 + 3] = -1;
                    B[i * 3 + 2, i * 3 + 3] = -1;
                    Bx[i * 3 + 2, 0] = 0;
                    By[i * 3 + 2, 0] = 0;
                }
                if (i != ACount - 1)
                {
                    A[i * 3 + 3, i * 3 + 1] = 2;
                    A[i * 3 + 3, i * 3 + 2] = 3*2;
                    B[i * 3 + 3, i * 3 + 1] = 2;
                    B[i * 3 + 3, i * 3 + 2] = 3*2;
                    if (i != 0) { 
                        A[i * 3 + 3, i * 3 + 4] = -2;
                        B[i * 3 + 3, i * 3 + 4] = -2;
                    }
                    else
                    {
                        A[i * 3 + 3, i * 3+4] = -2;
                        B[i * 3 + 3, i * 3+4] = -2;
                    }
                }
            }

            LightweightMatrixCSharp.MatrixD coefficientsX = (B.Invert()) * Bx;
            LightweightMatrixCSharp.MatrixD coefficientsY = (A.Invert()) * By;

            xCoefficients = new float[ACount * 4];
            yCoefficients = new float[ACount * 4];

            for (int i = 0; i < ACount; i++)
            { 
                this.xCoefficients[i * 4] = controlPoints[i].X;
                this.yCoefficients[i * 4] = controlPoints[i].Y;
            }
            for (int i = 0; i < ACount; i++)
            {
                this.xCoefficients[i * 4] = controlPoints[i].X;
                this.yCoefficients[i * 4] = controlPoints[i].Y;

                this.xCoefficients[i * 4 + 1] = (float)coefficientsX[i * 3, 0];
                this.yCoefficients[i * 4 + 1] = (float)coefficientsY[i * 3, 0];

                this.xCoefficients[i * 4 + 2] = (float)coefficientsX[i * 3 + 1, 0];
                this.yCoefficients[i * 4 + 2] = (float)coefficientsY[i * 3 + 1, 0];

                this.xCoefficients[i * 4 + 3] = (float)coefficientsX[i * 3 + 2, 0];
                this.yCoefficients[i * 4 + 3] = (float)coefficientsY[i * 3 + 2, 0];
            }
        }
        /// <summary>
        /// t is a fraction of the total arc length. Inside a segment, the remaining distance maps
        /// straight onto the local parameter, which only roughly gives even spacing because the
        /// parameter speed varies. Example: lengths 10 and 20 with t=0.5 give distance 15, segment
        /// 1 and local t 0.25.
        /// </summary>
        public Vector2 SamplePoint(float t)
        {
            if (t > 1||t<0)
                throw new ArgumentException("t must be between 0 and 1. ");
            if (t == 0)
                return controlPoints[0];
            else if (t == 1)
                return controlPoints[controlPoints.Length-1];
            else
            {
                float dist = length * t;
                int seg = 0;
                float distSum = segmentLengths[0];
                while(distSum < dist)
                {
                    seg++;
                    distSum += segmentLengths[seg];
                }
                float segT = (dist - (distSum - segmentLengths[seg])) / segmentLengths[seg];
                return CalculateSplinePoint(seg, segT);
            }
        }
        /// <summary>
        /// direction receives the unit normal: the tangent (x, y) turned to (-y, x) and normalised.
        /// Example: tangent (3, 0) gives (0, 1). At t=0 and t=1 the tangent is taken just inside
        /// the ends, where it would otherwise be zero.
        /// </summary>
        public Vector2 SamplePoint(float t,out Vector2 direction)
        {
            if (t > 1 || t < 0)
                throw new ArgumentException("t must be between 0 and 1. ");
            if (t == 0)
            {
                direction = CalculateSplineDeriv(0, 0.00001f);
                direction = new Vector2(-direction.Y, direction.X);
                direction.Normalize();
                return controlPoints[0];
            }
            else if (t == 1)
            {
                direction = CalculateSplineDeriv(controlPoints.Length - 2, 0.99999f);
                direction = new Vector2(-direction.Y, direction.X);
                direction.Normalize();
                return controlPoints[controlPoints.Length - 1];
            }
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
                direction = CalculateSplineDeriv(seg, segT);
                direction = new Vector2(-direction.Y, direction.X);
                direction.Normalize();
                return CalculateSplinePoint(seg, segT);
            }
        }
        /// <summary>
        /// Returns the segment index plus the local fraction as one float. For t=1 it returns a
        /// value just below Segments, so truncating it still gives the last segment.
        /// </summary>
        private float GetSegFromT(float t)
        {
            if (t == 0)
                return 0;
            else if (t == 1)
                return Segments-1e-6f;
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
        /// <summary>
        /// Evaluates each cubic at evenly spaced local t values and adds up the chord lengths, so
        /// the coefficients must already exist. More samples give a closer arc length.
        /// </summary>
        private void CalculateCurveLength()
        {
            length = 0;
            segmentLengths = new float[controlPoints.Length-1];
            for (int i = 0; i < controlPoints.Length - 1; i++) {
                float segLength = 0;
                Vector2 prevPoint = controlPoints[i];
                for (int j = 1; j <= samples; j++)
                {
                    Vector2 nextPoint = CalculateSplinePoint(i, j / (float)samples);
                    segLength += (nextPoint - prevPoint).Length();
                    prevPoint = nextPoint;
                }
                segmentLengths[i] = segLength;
                length += segLength;
            }
        }
        public Vector2 CalculateSplinePoint(int segment, float t)
        {
            return new Vector2(CalculateSplinePointX(segment, t), CalculateSplinePointY(segment, t));
        }
        float CalculateSplinePointX(int segment, float t)
        {
            return xCoefficients[segment * 4] + xCoefficients[segment*4+1]*t+xCoefficients[segment*4+2]*t*t+xCoefficients[segment*4+3]*t*t*t;
        }
        float CalculateSplinePointY(int segment, float t)
        {
            return yCoefficients[segment * 4] + yCoefficients[segment * 4 + 1] * t + yCoefficients[segment * 4 + 2] * t * t + yCoefficients[segment * 4 + 3] * t * t * t;
        }
        /// <summary>
        /// Tangent with respect to the local t. Exact 0 and 1 are moved slightly inside because the
        /// path's end derivatives are solved to zero, and this shift happens at every segment's
        /// ends.
        /// </summary>
        public Vector2 CalculateSplineDeriv(int segment, float t)
        {
            if (t == 0)
                return CalculateSplineDeriv(segment, 0.00001f);
            else if (t == 1)
                return CalculateSplineDeriv(segment, 0.99999f);
            else
                return new Vector2(CalculateSplineDerivX(segment, t), CalculateSplineDerivY(segment, t));
        }
        float CalculateSplineDerivX(int segment, float t)
        {
            return xCoefficients[segment * 4 + 1] + 2*xCoefficients[segment * 4 + 2] * t + 3*xCoefficients[segment * 4 + 3] * t * t;
        }
        float CalculateSplineDerivY(int segment, float t)
        {
            return yCoefficients[segment * 4 + 1] + 2 * yCoefficients[segment * 4 + 2] * t + 3 * yCoefficients[segment * 4 + 3] * t * t;
        }
        /// <summary>
        /// Tangent at a global t: splits GetSegFromT's result into a segment and a fraction, and
        /// moves a zero fraction slightly inward.
        /// </summary>
        public Vector2 CalculateSplineDeriv(float t)
        {
            float seg = GetSegFromT(t);
            int r = (int)seg;
            seg -= r;
            if (seg == 0)
                return CalculateSplineDeriv(r, 0.00001f);
            else if (seg == 1)
                return CalculateSplineDeriv(r, 0.99999f);
            else
                return new Vector2(CalculateSplineDerivX(r, seg), CalculateSplineDerivY(r, seg));
        }
        /// <summary>
        /// Arc length of one segment as measured at construction; PathCreature divides its speed by
        /// this value.
        /// </summary>
        public float SegmentLength(int seg)
        {
            return segmentLengths[seg];
        }
    }
}
