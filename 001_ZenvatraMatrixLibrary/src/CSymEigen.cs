/*
 * Computes the real eigenvalues and the eigenvectors of a Hermitian complex matrix with LAPACK
 * routine ZHEEV. The constructor copies the input, queries the workspace size, then solves in
 * place. Afterwards a holds the eigenvectors as its columns and w holds the eigenvalues in
 * ascending order. The getters read these two buffers, and Succeded reports whether LAPACK
 * returned info 0.
 */
namespace Zenvatra.MatrixLibrary
{
    public class CSymEigen
    {
        int n;
        private unsafe complex* a;
        /// <summary>
        /// n real eigenvalues, in ascending order.
        /// </summary>
        private unsafe double* w;
        /// <summary>
        /// ZHEEV info: 0 on success, negative for a bad argument, positive when the iteration did
        /// not converge.
        /// </summary>
        int inf;
        unsafe public double get_Eigenvalue(int index)
        {
            if (index >= 0 && index < this.n)
            {
                return this.w[index];
            }
            else
            {
                throw new IndexOutOfBoundsException("Index out of bounds.");
            }
        }
        public unsafe Vector Eigenvalues
        {
            get
            {
                return new Vector(this.w, this.n, 1);
            }
        }
        public unsafe CMatrix Eigenvectors
        {
            get
            {
                if (this.a == null)
                {
                    return null;
                }
                else
                {
                    return new CMatrix(this.a, this.n, this.n);
                }
            }
        }
        [System.Runtime.CompilerServices.IndexerName("Eigenvector")]
        public unsafe CVector this[int index]
        {
            get
            {
                if (index >= 0 && index < this.n)
                {
                    if (this.a == null)
                    {
                        return null;
                    }
                    else
                    {
                        // Eigenvector index is column index of a, starting at n*index; for n = 4
                        // and index 2 that is offset 8.
                        return new CVector(this.a + this.n * index, this.n, 1);
                    }
                }
                else
                {
                    throw new IndexOutOfBoundsException("Index out of bounds.");
                }
            }
        }
        public bool Succeded
        {
            get
            {
                return this.inf == 0;
            }
        }
        public unsafe Matrix D
        {
            get
            {
                int i;
                Matrix result = new Matrix(this.n, this.n);
                for (i = 0; i < this.n; i++)
                {
                    // Real diagonal matrix of the eigenvalues at the column-major diagonal offsets
                    // (n+1)*i.
                    result.a[(this.n + 1) * i] = w[i];
                }
                return result;
            }
        }
        public int Size
        {
            get
            {
                return this.n;
            }
        }
        /// <summary>
        /// Solves the eigenproblem of a copy of the Hermitian matrix with LAPACK routine ZHEEV,
        /// reading its lower triangle; a then holds the eigenvectors.
        /// </summary>
        /// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
        public unsafe CSymEigen(CMatrix matrix)
        {
            if (matrix.mRows != matrix.mCols)
            {
                throw new NotSquareMatrixException("The matrix is not square.");
            }
            int n, info, lwork = -1;
            this.n = n = matrix.mRows;
            // 'V' asks for eigenvectors; 'L' makes ZHEEV read only the lower triangle, so the
            // upper one is not consulted.
            sbyte jobz = (sbyte)'V', uplo = (sbyte)'L';
            complex size;
            this.a = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * n * sizeof(complex));
            this.w = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * sizeof(double));
            Module.cblas_zcopy(n * n, matrix.a, 1, this.a, 1);
            // max(1, 3n-2) doubles, as ZHEEV requires; for n = 4 that is 10.
            fixed (double* rwork = new double[System.Math.Max(1, 3 * n - 2)])
            {
                // The first call only asks for the best workspace size.
                Module.zheev(&jobz, &uplo, &n, (_MKL_Complex16*)this.a, &n, this.w, (_MKL_Complex16*)&size, &lwork, rwork, &info);
                // The query returns the optimal workspace length in the real part of size.
                lwork = (int)size.Real;
                fixed (complex* work = new complex[lwork])
                {
                    Module.zheev(&jobz, &uplo, &n, (_MKL_Complex16*)this.a, &n, this.w, (_MKL_Complex16*)work, &lwork, rwork, &info);
                }
            }
            this.inf = info;
        }
    }
}
