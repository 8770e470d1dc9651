namespace Zenvatra.MatrixLibrary
{
    public class CLQ
    {
        int mRows;
        int mCols;
        int mCells;
        private unsafe Zenvatra.MatrixLibrary.complex* a;
        private unsafe Zenvatra.MatrixLibrary.complex* tau;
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
        /// L is mRows by min(mRows, mCols). From each column i it copies rows i and below, leaving
        /// out everything above the diagonal. A 2×4 input gives a 2×2 lower triangle.
        /// </summary>
        public unsafe CMatrix L
        {
            get
            {
                int i, j;
                int n = (int)((this.mRows < this.mCols) ? this.mRows : this.mCols);
                Zenvatra.MatrixLibrary.CMatrix result = new Zenvatra.MatrixLibrary.CMatrix(this.mRows, n);
                for (i = 0; i < n; i++)
                {
                    for (j = i; j < this.mRows; j++)
                    {
                        result.a[this.mRows * i + j] = a[this.mRows * i + j];
                    }
                }
                return result;
            }
        }
    }
}
