/*
 * Computes eigenvalues, and optionally left and right eigenvectors, of a general complex square
 * matrix with LAPACK routine ZGEEVX, then serves them through read-only accessors. The constructor
 * copies the input into unmanaged buffers. It runs a workspace query first and then the real
 * solve, leaving the results in w, vl and vr for every getter to read. Eigenvectors are stored
 * column-major, one per column, so vector k starts at offset k*n. Succeded reports whether LAPACK
 * returned info 0.
 */
namespace Zenvatra.MatrixLibrary
{
    public class CEigen
    {
        /// <summary>
        /// Order of the square matrix; every buffer below is sized from it.
        /// </summary>
        int n;
        /// <summary>
        /// Working copy of the input, which ZGEEVX overwrites.
        /// </summary>
        private unsafe complex* a;
        /// <summary>
        /// The n eigenvalues, in the order ZGEEVX returns them.
        /// </summary>
        private unsafe complex* w;
        /// <summary>
        /// Left eigenvectors, n by n column-major, or null when they were not requested.
        /// </summary>
        private unsafe complex* vl;
        /// <summary>
        /// Right eigenvectors, n by n column-major, or null when they were not requested.
        /// </summary>
        private unsafe complex* vr;
        /// <summary>
        /// Balancing details written by ZGEEVX, n entries.
        /// </summary>
        private unsafe double* scale;
        /// <summary>
        /// LAPACK info of the solve: 0 on success, negative for a bad argument, positive when the
        /// QR algorithm did not converge.
        /// </summary>
        int inf;
        /// <summary>
        /// Range-checked read of one eigenvalue; index runs from 0 to n-1.
        /// </summary>
        unsafe public complex get_Eigenvalue(int index)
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
        public unsafe CVector Eigenvalues
        {
            get
            {
                return new CVector(this.w, this.n, 1);
            }
        }
        unsafe public CVector get_Eigenvector(int index)
        {
            if (index >= 0 && index < this.n)
            {
                if (this.vr == null)
                {
                    return null;
                }
                else
                {
                    // Column index of the column-major n by n block starts at index*n; for n = 3
                    // and index 2 that is element 6.
                    return new CVector(this.vr + index * n, this.n, 1);
                }
            }
            else
            {
                throw new IndexOutOfBoundsException("Index out of bounds.");
            }
        }
        public unsafe CMatrix Eigenvectors
        {
            get
            {
                if (this.vr == null)
                {
                    return null;
                }
                else
                {
                    // The pointer constructor copies all n*n elements, so changing the returned
                    // matrix leaves these results alone.
                    return new CMatrix(this.vr, this.n, this.n);
                }
            }
        }
        /// <summary>
        /// Exposed under the indexer name LeftEigenvector; it returns column index of vl, or null
        /// when left vectors were not computed.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("LeftEigenvector")]
        unsafe public CVector this[int index]
        {
            get
            {
                if (index >= 0 && index < this.n)
                {
                    if (this.vl == null)
                    {
                        return null;
                    }
                    else
                    {
                        return new CVector(this.vl + index * n, this.n, 1);
                    }
                }
                else
                {
                    throw new IndexOutOfBoundsException("Index out of bounds.");
                }
            }
        }
        public unsafe CMatrix LeftEigenvectors
        {
            get
            {
                if (this.vl == null)
                {
                    return null;
                }
                else
                {
                    return new CMatrix(this.vl, this.n, this.n);
                }
            }
        }
        /// <summary>
        /// Diagonal matrix of the eigenvalues. In column-major storage, element (i, i) sits at
        /// (n+1)*i, so for n = 3 the entries go to offsets 0, 4 and 8.
        /// </summary>
        public unsafe CMatrix D
        {
            get
            {
                int i;
                CMatrix result = new CMatrix(this.n, this.n);
                for (i = 0; i < this.n; i++)
                {
                    result.a[(this.n + 1) * i] = w[i];
                }
                return result;
            }
        }
        public bool Succeded
        {
            get
            {
                return this.inf == 0;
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
        /// Balances with both permutation and scaling and keeps left and right eigenvectors.
        /// </summary>
        public CEigen(CMatrix matrix) : this(matrix, BalanceType.Both, true, true)
        {
        }
        /// <summary>
        /// Solves the eigenproblem of a copy of the matrix with LAPACK routine ZGEEVX; vl and vr
        /// stay null when their eigenvectors are not asked for.
        /// </summary>
        /// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
        public unsafe CEigen(CMatrix matrix, BalanceType balance, bool leftEigenvectors, bool rightEigenvectors)
        {
            // ZGEEVX needs a square matrix, so a non-square one is refused before any memory is
            // taken.
            if (matrix.mRows != matrix.mCols)
            {
                throw new NotSquareMatrixException("The matrix is not square.");
            }
            int n, ilo, ihi, info, lwork = -1;
            double abnrm;
            this.n = n = matrix.mRows;
            // The enum value indexes this string, so BalanceType must run 0 to 3 in the order
            // none, permute, scale, both for the LAPACK letters N, P, S, B to match.
            sbyte balanc = (sbyte)"NPSB"[(int)balance];
            sbyte jobvl = (sbyte)(leftEigenvectors ? 'V' : 'N');
            sbyte jobvr = (sbyte)(rightEigenvectors ? 'V' : 'N');
            // Sense 'N' means no condition numbers are computed, so rconde and rcondv serve only
            // as scratch here.
            sbyte sense = (sbyte)'N';
            complex size;
            this.a = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * n * sizeof(complex));
            this.w = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * sizeof(complex));
            this.scale = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * sizeof(double));
            // vl and vr stay null unless requested; ZGEEVX does not reference them when its job
            // letter is 'N'.
            if (leftEigenvectors)
            {
                this.vl = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * n * sizeof(complex));
            }
            if (rightEigenvectors)
            {
                this.vr = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * n * sizeof(complex));
            }
            Module.cblas_zcopy(n * n, matrix.a, 1, this.a, 1);
            fixed (double* rconde = new double[n])
            fixed (double* rcondv = new double[n])
            fixed (double* rwork = new double[2 * n])
            {
                // The first call only asks for the best workspace size.
                Module.zgeevx(&balanc, &jobvl, &jobvr, &sense, &n, (_MKL_Complex16*)this.a, &n, (_MKL_Complex16*)this.w, (_MKL_Complex16*)this.vl, &n, (_MKL_Complex16*)this.vr, &n, &ilo, &ihi, this.scale, &abnrm, rconde, rcondv, (_MKL_Complex16*)&size, &lwork, rwork, &info);
                // With lwork -1, ZGEEVX stores the optimal workspace length in the real part of
                // size, which then sizes the real work array.
                lwork = (int)size.Real;
                fixed (complex* work = new complex[lwork])
                {
                    Module.zgeevx(&balanc, &jobvl, &jobvr, &sense, &n, (_MKL_Complex16*)this.a, &n, (_MKL_Complex16*)this.w, (_MKL_Complex16*)this.vl, &n, (_MKL_Complex16*)this.vr, &n, &ilo, &ihi, this.scale, &abnrm, rconde, rcondv, (_MKL_Complex16*)work, &lwork, rwork, &info);
                }
            }
            // Only the second call's info is kept.
            this.inf = info;
        }
    }
}
