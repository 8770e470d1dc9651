using System;
namespace Zenvatra.MatrixLibrary
{
    public partial class CSVD
    {
        int mRows;
        int mCols;
        int mCells;
        int inf;
        private unsafe double* s;
        private unsafe Zenvatra.MatrixLibrary.complex* u;
        private unsafe Zenvatra.MatrixLibrary.complex* vt;
        /// <summary>
        /// Null when U was not computed. Otherwise U has mRows rows and min(mRows, mCols) columns.
        /// </summary>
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
                        result = new Zenvatra.MatrixLibrary.CMatrix(this.u, this.mRows, this.mCols);
                    }
                    else
                    {
                        result = new Zenvatra.MatrixLibrary.CMatrix(this.u, this.mRows, this.mRows);
                    }
                    return result;
                }
            }
        }
        /// <summary>
        /// A tall input gives a square cols×cols S, and a wide one gives rows×cols. In both cases
        /// the singular values go on the diagonal, stepping by the row count of S plus 1.
        /// </summary>
        public unsafe Matrix S
        {
            get
            {
                int i;
                Matrix result;
                if (this.mRows >= this.mCols)
                {
                    Matrix r1 = new Zenvatra.MatrixLibrary.Matrix(this.mCols, this.mCols);
                    for (i = 0; i < this.mCols; i++)
                    {
                        r1.a[(this.mCols + 1) * i]= s[i];
                    }
                    result = r1;
                }
                else
                {
                    Matrix r2 = new Zenvatra.MatrixLibrary.Matrix(this.mRows, this.mCols);
                    for (i = 0; i < this.mRows; i++)
                    {
                        r2.a[(this.mRows + 1) * i] = s[i];
                    }
                    result = r2;
                }
                return result;
            }
        }
        public unsafe Vector SingularValues
        {
            get
            {
                int l = Math.Min(this.mRows, this.mCols);
                return new Zenvatra.MatrixLibrary.Vector(this.s, l, 1);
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
        /// <summary>
        /// V is the adjoint of the stored VH. Null when VH was not computed.
        /// </summary>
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
                    CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(this.vt, this.mCols, this.mCols).Adjoint();
                    return result;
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
                    return new Zenvatra.MatrixLibrary.CMatrix(this.vt, this.mCols, this.mCols);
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
        /// The default cutoff is max(rows, cols) times the largest singular value times double
        /// epsilon. s[0] is the largest because LAPACK returns singular values in descending order.
        /// A 100×50 matrix with s[0]=10 gets a cutoff of about 2.2e-13.
        /// </summary>
        unsafe public Zenvatra.MatrixLibrary.CMatrix PseudoInverse()
        {
            double tol = Math.Max(this.mRows, this.mCols) * *(this.s) * 2.220446049250313E-16;
            return this.PseudoInverse(tol);
        }
        /// <summary>
        /// Returns 0 if the SVD failed.
        /// </summary>
        unsafe public int Rank()
        {
            if (this.inf != 0)
            {
                return (int)(0);
            }
            else
            {
                double tol = Math.Max(this.mRows, this.mCols) * *(this.s) * 2.220446049250313E-16;
                int result = this.Rank(tol);
                return result;
            }
        }
        /// <summary>
        /// A negative tolerance is used as its absolute value. The scan runs from the smallest
        /// singular value upward and stops at the first one above the tolerance, which relies on
        /// descending order. If none exceed it, i ends at -1 and the rank is 0.
        /// </summary>
        unsafe public int Rank(double tolerance)
        {
            if (this.inf != 0)
            {
                return 0;
            }
            int i;
            double tol = Math.Abs(tolerance);
            for (i = Math.Min(this.mRows, this.mCols) - 1; i >= 0; i--)
            {
                if (this.s[i] > tol)
                {
                    break;
                }
            }
            int result = (int)((int)(i + 1));
            return result;
        }
    }
}
