/*
 * Computes a singular value decomposition, A = U*S*VH, of a complex matrix with LAPACK routine
 * zgesdd, and derives rank and pseudoinverse from it. The constructor factors a temporary copy and
 * keeps the singular values s, plus the full U and VH buffers unless only values were asked for.
 * When rows ≥ cols the getters give U as rows by cols and S as cols by cols; otherwise U is rows
 * by rows and S rows by cols. Rank and PseudoInverse both treat singular values at or below a
 * tolerance as zero.
 */
using System;
namespace Zenvatra.MatrixLibrary
{
    public partial class CSVD
    {
        int mRows;
        int mCols;
        int mCells;
        int inf;
        /// <summary>
        /// min(rows, cols) singular values, largest first as zgesdd returns them.
        /// </summary>
        private unsafe double* s;
        /// <summary>
        /// Full rows by rows U and cols by cols VH, column-major; both stay null when only values
        /// were computed.
        /// </summary>
        private unsafe complex* u;
        private unsafe complex* vt;
        public unsafe CMatrix U
        {
            get
            {
                if (this.u == null)
                {
                    return null;
                }
                else
                {
                    CMatrix result;
                    if (this.mRows >= this.mCols)
                    {
                        // The first mCols columns of the full U are its first rows*cols elements,
                        // giving the thin U.
                        result = new CMatrix(this.u, this.mRows, this.mCols);
                    }
                    else
                    {
                        result = new CMatrix(this.u, this.mRows, this.mRows);
                    }
                    return result;
                }
            }
        }
        public unsafe Matrix S
        {
            get
            {
                int i;
                Matrix result;
                if (this.mRows >= this.mCols)
                {
                    result = new Matrix(this.mCols, this.mCols);
                    for (i = 0; i < this.mCols; i++)
                    {
                        result.a[(this.mCols + 1) * i]= s[i];
                    }
                }
                else
                {
                    result = new Matrix(this.mRows, this.mCols);
                    for (i = 0; i < this.mRows; i++)
                    {
                        result.a[(this.mRows + 1) * i] = s[i];
                    }
                }
                return result;
            }
        }
        public unsafe Vector SingularValues
        {
            get
            {
                int l = Math.Min(this.mRows, this.mCols);
                return new Vector(this.s, l, 1);
            }
        }
        [System.Runtime.CompilerServices.IndexerName("SingularValue")]
        unsafe public double this[int index]
        {
            get
            {
                int l = Math.Min(this.mRows, this.mCols);
                if (index >= 0 && index < l)
                {
                    return this.s[index];
                }
                else
                {
                    throw new IndexOutOfBoundsException("Index out of bounds.");
                }
            }
        }
        public unsafe CMatrix V
        {
            get
            {
                if (this.vt == null)
                {
                    return null;
                }
                else
                {
                    // VH holds the conjugate transpose of V, so its adjoint is V.
                    return new CMatrix(this.vt, this.mCols, this.mCols).Adjoint();
                }
            }
        }
        public unsafe CMatrix VH
        {
            get
            {
                if (this.vt == null)
                {
                    return null;
                }
                else
                {
                    return new CMatrix(this.vt, this.mCols, this.mCols);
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
        unsafe public CMatrix PseudoInverse()
        {
            // s[0] is the largest singular value; for a 3 by 2 matrix with s[0] = 5, the default
            // tolerance is about 3.3e-15.
            double tol = Math.Max(this.mRows, this.mCols) * *(this.s) * 2.220446049250313E-16;
            return this.PseudoInverse(tol);
        }
        unsafe public int Rank()
        {
            // A failed decomposition reports rank 0.
            if (this.inf != 0)
            {
                return 0;
            }
            else
            {
                double tol = Math.Max(this.mRows, this.mCols) * *(this.s) * 2.220446049250313E-16;
                return this.Rank(tol);
            }
        }
        unsafe public int Rank(double tolerance)
        {
            if (this.inf != 0)
            {
                return 0;
            }
            int i;
            double tol = Math.Abs(tolerance);
            // Values fall as the index grows, so the scan stops at the last one above the
            // tolerance. For s = {5, 1e-3, 1e-20} and tolerance 1e-12, it stops at index 1 and
            // returns 2. If none passes, i ends at -1 and the rank is 0.
            for (i = Math.Min(this.mRows, this.mCols) - 1; i >= 0; i--)
            {
                if (this.s[i] > tol)
                {
                    break;
                }
            }
            return i + 1;
        }
        /// <summary>
        /// Decomposes a copy of the matrix with LAPACK routine "zgesdd": U, S and VH.
        /// </summary>
        public CSVD(CMatrix matrix) : this(matrix, false)
        {
        }
        /// <summary>
        /// With valuesOnly true only the singular values are computed (what CMatrix.Rank needs),
        /// and U, V and VH are null.
        /// </summary>
        public unsafe CSVD(CMatrix matrix, bool valuesOnly)
        {
            this.mRows = matrix.mRows;
            this.mCols = matrix.mCols;
            this.mCells = matrix.mCells;
            int m = this.mRows, n = this.mCols, k = Math.Min(m, n), info, lwork = -1;
            // 'A' computes all columns of U and all rows of VH; 'N' computes only the singular
            // values.
            sbyte jobz = (sbyte)(valuesOnly ? 'N' : 'A');
            complex size;
            this.s = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(k * sizeof(double));
            if (!valuesOnly)
            {
                this.u = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(m * m * sizeof(complex));
                this.vt = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * n * sizeof(complex));
            }
            // zgesdd destroys its input, so it works on a copy whose buffer is freed right after
            // the solve.
            CMatrix copy = new CMatrix(matrix);
            // The real and integer workspaces are sized by the job as zgesdd requires; for 'N'
            // that is only 7*min(m, n) doubles.
            double[] rwork = new double[valuesOnly ? 7 * k : k * Math.Max(5 * k + 7, 2 * Math.Max(m, n) + 2 * k + 1)];
            int[] iwork = new int[8 * k];
            fixed (double* rw = rwork)
            fixed (int* iw = iwork)
            {
                // The first call only asks for the best workspace size.
                Module.zgesdd(&jobz, &m, &n, (_MKL_Complex16*)copy.a, &m, this.s, (_MKL_Complex16*)this.u, &m, (_MKL_Complex16*)this.vt, &n, (_MKL_Complex16*)&size, &lwork, rw, iw, &info);
                // The query returns the optimal workspace length in the real part of size.
                lwork = (int)size.Real;
                fixed (complex* work = new complex[lwork])
                {
                    Module.zgesdd(&jobz, &m, &n, (_MKL_Complex16*)copy.a, &m, this.s, (_MKL_Complex16*)this.u, &m, (_MKL_Complex16*)this.vt, &n, (_MKL_Complex16*)work, &lwork, rw, iw, &info);
                }
            }
            System.Runtime.InteropServices.Marshal.FreeHGlobal((IntPtr)copy.a);
            this.inf = info;
        }
        /// <summary>
        /// The pseudoinverse V * S⁺ * Uᴴ, inverting only the singular values above |tolerance|.
        /// </summary>
        unsafe public CMatrix PseudoInverse(double tolerance)
        {
            int i;
            double tol = Math.Abs(tolerance);
            // Requires U and V, so the instance must have been built with valuesOnly false.
            CMatrix u1 = this.U;
            // S⁺ is cols by U's column count, which makes V * S⁺ * Uᴴ a cols by rows matrix.
            CMatrix sp = new CMatrix(this.mCols, u1.Cols);
            for (i = 0; i < Math.Min(this.mRows, this.mCols); i++)
            {
                // Singular values at or below tol stay zero: with s = {4, 1e-18} and tol 1e-12, S⁺
                // has 0.25 and 0 on its diagonal.
                if (this.s[i] > tol)
                {
                    sp[i, i] = new complex(1.0 / this.s[i]);
                }
            }
            return this.V * sp * u1.Adjoint();
        }
    }
}
