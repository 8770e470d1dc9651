/*
 * Computes the Cholesky factor L, with A = L*Lᵀ, of a real symmetric positive definite matrix by
 * running LAPACK routine dpotrf on a copy. The constructor stores the result and info. L returns
 * the lower triangle when the factorization succeeded and null otherwise.
 */
namespace Zenvatra.MatrixLibrary
{
    public class Cholesky
    {
        int n;
        int inf;
        private unsafe double* a;
        public int Size
        {
            get
            {
                return this.n;
            }
        }
        public unsafe Matrix L
        {
            get
            {
                if (this.inf != 0)
                {
                    return null;
                }
                else
                {
                    int i, j;
                    Matrix result = new Matrix(this.n, this.n);
                    for (i = 0; i < this.n; i++)
                    {
                        for (j = 0; j <= i; j++)
                        {
                            // dpotrf leaves the strict upper triangle as the input had it, so only
                            // j ≤ i is copied; for n = 2 that is offsets 0, 1 and 3.
                            result.a[this.n * j + i] = a[this.n * j + i];
                        }
                    }
                    return result;
                }
            }
        }
        public bool Succeeded
        {
            get
            {
                return this.inf == 0;
            }
        }
        /// <summary>
        /// Factors a copy of the matrix with LAPACK routine dpotrf, using its lower triangle; the
        /// matrix is left unchanged.
        /// </summary>
        /// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
        public unsafe Cholesky(Matrix matrix)
        {
            if (matrix.mRows != matrix.mCols) throw new NotSquareMatrixException("The matrix is not square.");
            int size = this.n = matrix.mRows, info;
            sbyte uplo = (sbyte)'L';
            this.a = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(matrix.mCells * sizeof(double));
            Module.cblas_dcopy(matrix.mCells, matrix.a, 1, this.a, 1);
            Module.dpotrf(&uplo, &size, this.a, &size, &info);
            // Positive info means a leading minor is not positive definite.
            this.inf = info;
        }
    }
}
