using System;
namespace Zenvatra.MatrixLibrary
{
    /// <summary>
    /// Holds a complex QR factorisation with column pivoting.
    /// </summary>
    public class CQR
    {
        int mRows;
        int mCols;
        int mCells;
        private unsafe Zenvatra.MatrixLibrary.complex* a;
        private unsafe Zenvatra.MatrixLibrary.complex* tau;
        private unsafe int* jpvt;
        public int Rows
        {
            get
            {
                return this.mRows;
            }
        }
        public int Cols
        {
            get
            {
                return this.mCols;
            }
        }
        /// <summary>
        /// R is min(rows, cols) by mCols. Column i takes its first min(i+1, n) entries, which forms
        /// the upper trapezoid. For a 3×5 input, columns 2 to 4 each take all 3 rows.
        /// </summary>
        public unsafe CMatrix R
        {
            get
            {
                int i, k;
                int n = Math.Min(this.mRows, this.mCols);
                int ln;
                Zenvatra.MatrixLibrary.CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(n, this.mCols);
                for (i = 0; i < this.mCols; i++)
                {
                    ln = Math.Min(i + 1, n);
                    for (k = 0; k < ln; k++)
                    {
                        int index = n * i + k;
                        result.a[index] = a[this.mRows * i + k];
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// jpvt is 1-based, so column i of P gets One at row jpvt[i]-1.
        /// </summary>
        public unsafe CMatrix P
        {
            get
            {
                int i;
                CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(this.mCols, this.mCols);
                for (i = 0; i < this.mCols; i++)
                {
                    int row = jpvt[i] - 1;
                    complex item = complex.One;
                    result[row, i] = item;
                }
                return result;
            }
        }
        /// <summary>
        /// Returns the same pivots as P, converted to 0-based.
        /// </summary>
        public unsafe int[] Pivots
        {
            get
            {
                int i;
                int[] result = new int[this.mCols];
                result.Initialize();
                for (i = 0; i < this.mCols; i++)
                {
                    result[i] = this.jpvt[i] - 1;
                }
                return result;
            }
        }
    }
}
