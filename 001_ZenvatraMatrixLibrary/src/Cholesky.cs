namespace Zenvatra.MatrixLibrary
{
    /// <summary>
    /// Holds a real Cholesky factor in a, stored n by n column-major, with inf as the factorisation
    /// status.
    /// </summary>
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
        /// <summary>
        /// Null when the factorisation failed. Only entries at row i, column j with j &lt;= i are
        /// copied, so the lower triangle and diagonal are taken and the rest of a is left behind.
        /// </summary>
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
                    Matrix result = new Zenvatra.MatrixLibrary.Matrix(this.n, this.n);
                    for (i = 0; i < this.n; i++)
                    {
                        for (j = 0; j <= i; j++)
                        {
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
    }
}
