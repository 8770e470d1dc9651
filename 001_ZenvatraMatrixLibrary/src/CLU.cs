namespace Zenvatra.MatrixLibrary
{
    public class CLU
    {
        unsafe Zenvatra.MatrixLibrary.complex* a;
        unsafe int* ipiv;
        int mRows;
        int mCols;
        int mCells;
        int np;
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
        /// <summary>
        /// The unit diagonal is written explicitly because only the entries below it are copied
        /// from a. The result is mRows by np.
        /// </summary>
        public unsafe CMatrix L
        {
            get
            {
                int i, k, j;
                complex* lower;
                Zenvatra.MatrixLibrary.CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(this.mRows, this.np);
                lower = result.a;
                for (i = 0; i < this.np; i++)
                {
                    lower[(this.mRows + 1) * i] = Zenvatra.MatrixLibrary.complex.One;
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
        /// <summary>
        /// U is np by mCols. Column i takes rows 0..i of a, since the break fires only after the
        /// diagonal entry is copied, and it is capped at np rows.
        /// </summary>
        public unsafe CMatrix U
        {
            get
            {
                int i, k;
                Zenvatra.MatrixLibrary.CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(this.np, this.mCols);
                complex* upper = result.a;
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
        /// <summary>
        /// Puts One at row piv[i], column i of an mRows by mRows matrix.
        /// </summary>
        public unsafe CMatrix P
        {
            get
            {
                int i;
                CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(this.mRows, this.mRows);
                int[] piv = this.Pivots;
                for (i = 0; i < this.mRows; i++)
                {
                    result.a[piv[i] + this.mRows * i] = Zenvatra.MatrixLibrary.complex.One;
                }
                return result;
            }
        }
        /// <summary>
        /// ipiv holds 1-based row swaps, applied in order to the identity ordering. With 3 rows and
        /// ipiv {3,3,3}, swapping 0 and 2 gives [2,1,0], then swapping 1 and 2 gives [2,0,1].
        /// </summary>
        public unsafe int[] Pivots
        {
            get
            {
                int i;
                int[] result = new int[this.mRows];
                result.Initialize();
                for (i = 0; i < this.mRows; i++)
                {
                    result[i] = i;
                }
                for (i = 0; i < this.np; i++)
                {
                    int j = ipiv[i] - 1;
                    if (j != i)
                    {
                        int d = (int)result[i];
                        result[i] = result[j];
                        result[j] = d;
                    }
                }
                return result;
            }
        }
        /// <summary>
        /// Any nonzero status counts as singular.
        /// </summary>
        public bool IsSingular
        {
            get
            {
                return this.inf != 0;
            }
        }
    }
}
