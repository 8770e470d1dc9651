/*
 * Computes a QR factorization with column pivoting, A*P = Q*R, of a complex matrix with LAPACK
 * routine ZGEQP3. The constructor copies the input, clears jpvt and runs a workspace query before
 * the real call. Afterwards, a holds R on and above its diagonal with Q's reflectors below, and
 * tau holds their scalar factors. jpvt holds the 1-based column order that R, P and Pivots read.
 */
using System;
namespace Zenvatra.MatrixLibrary
{
    public class CQR
    {
        int mRows;
        int mCols;
        int mCells;
        private unsafe complex* a;
        /// <summary>
        /// Scalar factors of the min(rows, cols) reflectors that define Q.
        /// </summary>
        private unsafe complex* tau;
        /// <summary>
        /// jpvt[i] is the 1-based input column moved to position i.
        /// </summary>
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
        public unsafe CMatrix R
        {
            get
            {
                int i, k;
                int n = Math.Min(this.mRows, this.mCols);
                int ln;
                CMatrix result = new CMatrix(n, this.mCols);
                for (i = 0; i < this.mCols; i++)
                {
                    // Column i of R has min(i+1, n) rows on or above the diagonal; for a 3 by 4
                    // matrix, column 3 copies rows 0 to 2.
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
        public unsafe CMatrix P
        {
            get
            {
                int i;
                CMatrix result = new CMatrix(this.mCols, this.mCols);
                for (i = 0; i < this.mCols; i++)
                {
                    // Column i of P has its 1 in row jpvt[i]-1, so A*P lists A's columns in pivot
                    // order.
                    int row = jpvt[i] - 1;
                    result[row, i] = complex.One;
                }
                return result;
            }
        }
        public unsafe int[] Pivots
        {
            get
            {
                int i;
                int[] result = new int[this.mCols];
                for (i = 0; i < this.mCols; i++)
                {
                    // Converted from LAPACK's 1-based to 0-based indices.
                    result[i] = this.jpvt[i] - 1;
                }
                return result;
            }
        }
        /// <summary>
        /// Factors a copy of the matrix with LAPACK routine ZGEQP3, every column free to pivot; the
        /// matrix is left unchanged.
        /// </summary>
        public unsafe CQR(CMatrix matrix)
        {
            int m, n, info, lwork = -1;
            this.mRows = m = matrix.mRows;
            this.mCols = n = matrix.mCols;
            this.mCells = matrix.mCells;
            complex size;
            this.a = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(this.mCells * sizeof(complex));
            this.tau = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(Math.Min(m, n) * sizeof(complex));
            this.jpvt = (int*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * sizeof(int));
            Module.cblas_zcopy(this.mCells, matrix.a, 1, this.a, 1);
            // A zero entry leaves that column free to be chosen as a pivot.
            for (int i = 0; i < n; i++)
            {
                this.jpvt[i] = 0;
            }
            fixed (double* rwork = new double[2 * n])
            {
                // The first call only asks for the best workspace size.
                Module.zgeqp3(&m, &n, (_MKL_Complex16*)this.a, &m, this.jpvt, (_MKL_Complex16*)this.tau, (_MKL_Complex16*)&size, &lwork, rwork, &info);
                // The query returns the optimal workspace length in the real part of size.
                lwork = (int)size.Real;
                fixed (complex* work = new complex[lwork])
                {
                    Module.zgeqp3(&m, &n, (_MKL_Complex16*)this.a, &m, this.jpvt, (_MKL_Complex16*)this.tau, (_MKL_Complex16*)work, &lwork, rwork, &info);
                }
            }
        }
    }
}
