// Stand-in for MatrixD of the LightweightMatrixCSharp library, which no package registry serves.
// Written from this project's calls alone: a dense matrix of doubles with an indexer, the matrix
// product and the inverse (Gauss-Jordan elimination with partial pivoting).
using System;

namespace LightweightMatrixCSharp
{
    public class MatrixD
    {
        private readonly double[,] values;

        public int Rows { get; }
        public int Cols { get; }

        public MatrixD(int rows, int cols)
        {
            Rows = rows;
            Cols = cols;
            values = new double[rows, cols];
        }

        public double this[int row, int col]
        {
            get { return values[row, col]; }
            set { values[row, col] = value; }
        }

        public static MatrixD operator *(MatrixD a, MatrixD b)
        {
            if (a.Cols != b.Rows)
                throw new ArgumentException("The left matrix's columns must match the right matrix's rows.");
            MatrixD product = new MatrixD(a.Rows, b.Cols);
            for (int r = 0; r < a.Rows; r++)
                for (int c = 0; c < b.Cols; c++)
                {
                    double sum = 0;
                    for (int k = 0; k < a.Cols; k++)
                        sum += a[r, k] * b[k, c];
                    product[r, c] = sum;
                }
            return product;
        }

        public MatrixD Invert()
        {
            if (Rows != Cols)
                throw new InvalidOperationException("Only a square matrix can be inverted.");
            int n = Rows;
            MatrixD work = new MatrixD(n, n);
            MatrixD inverse = new MatrixD(n, n);
            for (int r = 0; r < n; r++)
            {
                inverse[r, r] = 1;
                for (int c = 0; c < n; c++)
                    work[r, c] = this[r, c];
            }
            for (int col = 0; col < n; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < n; r++)
                    if (Math.Abs(work[r, col]) > Math.Abs(work[pivot, col]))
                        pivot = r;
                if (work[pivot, col] == 0)
                    throw new InvalidOperationException("The matrix is singular.");
                work.SwapRows(col, pivot);
                inverse.SwapRows(col, pivot);
                double scale = work[col, col];
                for (int c = 0; c < n; c++)
                {
                    work[col, c] /= scale;
                    inverse[col, c] /= scale;
                }
                for (int r = 0; r < n; r++)
                {
                    double factor = work[r, col];
                    if (r == col || factor == 0)
                        continue;
                    for (int c = 0; c < n; c++)
                    {
                        work[r, c] -= factor * work[col, c];
                        inverse[r, c] -= factor * inverse[col, c];
                    }
                }
            }
            return inverse;
        }

        private void SwapRows(int a, int b)
        {
            for (int c = 0; c < Cols; c++)
                (values[a, c], values[b, c]) = (values[b, c], values[a, c]);
        }
    }
}
