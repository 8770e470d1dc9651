/*
 * Computes an LQ factorization of a complex matrix with LAPACK routine ZGELQF and keeps the
 * factored data so L can be extracted later. The constructor copies the input into an unmanaged
 * buffer and runs a workspace query before the real call. The L getter then reads the lower
 * triangle of that buffer.
 */
namespace Zenvatra.MatrixLibrary
{
    public class CLQ
    {
        int mRows;
        int mCols;
        int mCells;
        private unsafe complex* a;
        /// <summary>
        /// Scalar factors of the min(rows, cols) elementary reflectors that define Q.
        /// </summary>
        private unsafe complex* tau;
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
        public unsafe CMatrix L
        {
            get
            {
                int i, j;
                // L is rows by min(rows, cols). The entries of a above its diagonal belong to Q's
                // reflectors and are left out.
                int n = (this.mRows < this.mCols) ? this.mRows : this.mCols;
                CMatrix result = new CMatrix(this.mRows, n);
                for (i = 0; i < n; i++)
                {
                    // Starting j at i copies only the diagonal and below of column i; for a 3 by 2
                    // result, column 1 takes rows 1 and 2.
                    for (j = i; j < this.mRows; j++)
                    {
                        result.a[this.mRows * i + j] = a[this.mRows * i + j];
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Factors a copy of the matrix with LAPACK routine ZGELQF; the matrix is left unchanged.
        /// </summary>
        public unsafe CLQ(CMatrix matrix)
        {
            int m, n, info, lwork = -1;
            this.mRows = m = matrix.mRows;
            this.mCols = n = matrix.mCols;
            this.mCells = matrix.mCells;
            complex size;
            this.a = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(this.mCells * sizeof(complex));
            this.tau = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Math.Min(m, n) * sizeof(complex));
            Module.cblas_zcopy(this.mCells, matrix.a, 1, this.a, 1);
            // The first call only asks for the best workspace size.
            Module.zgelqf(&m, &n, (_MKL_Complex16*)this.a, &m, (_MKL_Complex16*)this.tau, (_MKL_Complex16*)&size, &lwork, &info);
            // The query returns the optimal workspace length in the real part of size.
            lwork = (int)size.Real;
            fixed (complex* work = new complex[lwork])
            {
                Module.zgelqf(&m, &n, (_MKL_Complex16*)this.a, &m, (_MKL_Complex16*)this.tau, (_MKL_Complex16*)work, &lwork, &info);
            }
        }
    }
}
