/*
 * Computes an LU factorization with partial pivoting, A = P*L*U, of a complex matrix with LAPACK
 * routine ZGETRF. From it the class derives L, U, the permutation, the inverse and the
 * determinant. The constructor stores the packed result in a: U on and above the diagonal, and L's
 * multipliers below it with L's unit diagonal implied. ipiv keeps LAPACK's 1-based row swaps,
 * which Pivots, P and Determinant replay, and Inverse hands both buffers to ZGETRI.
 */
namespace Zenvatra.MatrixLibrary
{
    public class CLU
    {
        unsafe complex* a;
        unsafe int* ipiv;
        int mRows;
        int mCols;
        int mCells;
        /// <summary>
        /// min(rows, cols): the number of pivots and the inner size of L and U.
        /// </summary>
        int np;
        /// <summary>
        /// ZGETRF info: 0 on success, positive k when U(k,k) is exactly zero, negative for a bad
        /// argument.
        /// </summary>
        int inf;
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
                int i, k, j;
                complex* lower;
                CMatrix result = new CMatrix(this.mRows, this.np);
                lower = result.a;
                for (i = 0; i < this.np; i++)
                {
                    // ZGETRF does not store L's unit diagonal, so it is written here.
                    lower[(this.mRows + 1) * i] = complex.One;
                    k = i + 1;
                    for (j = k; j < this.mRows; j++)
                    {
                        int index = this.mRows * i + j;
                        lower[index] = this.a[index];
                    }
                }
                return result;
            }
        }
        public unsafe CMatrix U
        {
            get
            {
                int i, k;
                CMatrix result = new CMatrix(this.np, this.mCols);
                complex* upper = result.a;
                // For column i, rows 0 up to min(i, np-1) are copied, giving the upper trapezoid;
                // the break stops right after row i.
                for (i = 0; i < this.mCols; i++)
                {
                    for (k = 0; k < this.np; k++)
                    {
                        upper[this.np * i + k] = a[this.mRows * i + k];
                        if (k >= i)
                        {
                            break;
                        }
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
                CMatrix result = new CMatrix(this.mRows, this.mRows);
                // Column i of P has its 1 in row piv[i], so P times L*U puts each row back where
                // it was in the input.
                int[] piv = this.Pivots;
                for (i = 0; i < this.mRows; i++)
                {
                    result.a[piv[i] + this.mRows * i] = complex.One;
                }
                return result;
            }
        }
        public unsafe int[] Pivots
        {
            get
            {
                int i;
                int[] result = new int[this.mRows];
                for (i = 0; i < this.mRows; i++)
                {
                    result[i] = i;
                }
                // ipiv[i] says row i was swapped with row ipiv[i] (1-based), so the swaps are
                // replayed in order on the identity. For ipiv = {3, 3, 3}, [0,1,2] becomes
                // [2,1,0], then [2,0,1], and the last step swaps nothing.
                for (i = 0; i < this.np; i++)
                {
                    int j = ipiv[i] - 1;
                    if (j != i)
                    {
                        int d = result[i];
                        result[i] = result[j];
                        result[j] = d;
                    }
                }
                return result;
            }
        }
        public bool IsSingular
        {
            get
            {
                // True for any nonzero info, which also covers a bad-argument result.
                return this.inf != 0;
            }
        }
        /// <summary>
        /// Factors a copy of the matrix with LAPACK routine ZGETRF; the matrix is left unchanged.
        /// </summary>
        public unsafe CLU(CMatrix matrix)
        {
            int m, n, info;
            this.mRows = m = matrix.mRows;
            this.mCols = n = matrix.mCols;
            this.mCells = matrix.mCells;
            this.np = System.Math.Min(m, n);
            this.a = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(this.mCells * sizeof(complex));
            this.ipiv = (int*)System.Runtime.InteropServices.Marshal.AllocHGlobal(this.np * sizeof(int));
            Module.cblas_zcopy(this.mCells, matrix.a, 1, this.a, 1);
            Module.ZGETRF(&m, &n, (_MKL_Complex16*)this.a, &m, this.ipiv, &info);
            this.inf = info;
        }
        /// <summary>
        /// The inverse of the factored matrix, with LAPACK routine ZGETRI.
        /// </summary>
        /// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
        /// <exception cref="SingularMatrixException">If the matrix is singular.</exception>
        public unsafe CMatrix Inverse()
        {
            if (this.mRows != this.mCols) throw new NotSquareMatrixException("The matrix is not square.");
            if (this.inf != 0) throw new SingularMatrixException();
            // Copies the packed factors so ZGETRI can overwrite them with the inverse without
            // spoiling this decomposition.
            CMatrix result = new CMatrix(this.a, this.mRows, this.mCols);
            int n = this.mRows, lwork = -1, info;
            complex size;
            // The first call only asks for the best workspace size.
            Module.ZGETRI(&n, (_MKL_Complex16*)result.a, &n, this.ipiv, (_MKL_Complex16*)&size, &lwork, &info);
            // The query returns the optimal workspace length in the real part of size.
            lwork = (int)size.Real;
            fixed (complex* work = new complex[lwork])
            {
                Module.ZGETRI(&n, (_MKL_Complex16*)result.a, &n, this.ipiv, (_MKL_Complex16*)work, &lwork, &info);
            }
            return result;
        }
        /// <summary>
        /// The product of U's diagonal, its sign changed once for every row swap.
        /// </summary>
        /// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
        public unsafe complex Determinant()
        {
            if (this.mRows != this.mCols) throw new NotSquareMatrixException("The matrix is not square.");
            complex det = complex.One;
            for (int i = 0; i < this.np; i++)
            {
                // (n+1)*i walks U's diagonal. Each ipiv entry that differs from its own 1-based
                // position marks a swap and flips the sign. For a 2 by 2 with ipiv = {2, 2}, the
                // result is -U(0,0)*U(1,1).
                det = det * this.a[(this.mRows + 1) * i];
                if (this.ipiv[i] != i + 1) det = -det;
            }
            return det;
        }
    }
}
