/*
 * Implements a complex dense matrix stored column-major in unmanaged memory, with element (row,
 * col) at index rows*col + row. It provides arithmetic, conversions, serialization and shortcuts
 * into the decomposition classes. Every constructor ends in the (rows, cols) one, which allocates
 * and zero-fills the buffer before copying constructors overwrite it. Most operations build a new
 * matrix; Resize, FillRandom and the Data, indexer, Rows and Cols setters change this one in
 * place. Products use BLAS zgemm, norms use LAPACK zlange, and Inverse, Determinant, Rank and
 * PseudoInverse build a CLU or CSVD.
 */
using System;
using System.Runtime.Serialization;
namespace Zenvatra.MatrixLibrary
{
    [Serializable]
    public partial class CMatrix : ICloneable, ISerializable
    {
        /// <summary>
        /// Column count; with mRows it fixes the layout, so element (r, c) is at a[mRows*c + r].
        /// </summary>
        internal int mCols;
        internal int mRows;
        /// <summary>
        /// mCells and a are not serialized directly; GetObjectData writes the values as a double
        /// array, and the deserializing constructor rebuilds both from rows and cols.
        /// </summary>
        [NonSerialized]
        internal int mCells;
        [NonSerialized]
        internal unsafe complex* a;
        /// <summary>
        /// Converts the real matrix to complex first, then uses the complex product.
        /// </summary>
        unsafe public static CMatrix operator *(CMatrix matrix1, Matrix matrix2)
        {
            return matrix1 * matrix2.ToCMatrix();
        }
        public static CMatrix operator *(complex scalar, CMatrix matrix)
        {
            return matrix * scalar;
        }
        /// <summary>
        /// Returns the same instance, not a copy; Plus returns a copy instead.
        /// </summary>
        public static CMatrix operator +(CMatrix matrix)
        {
            return matrix;
        }
        /// <summary>
        /// Exact element-wise equality of two matrices of the same size: two nulls are equal, and
        /// one null is not. Casting to object keeps the null tests off any overloaded ==. IsEqual
        /// compares with a tolerance instead.
        /// </summary>
        unsafe public static bool op_Equality(CMatrix matrix1, CMatrix matrix2)
        {
            if ((object)matrix1 == null && (object)matrix2 == null)
            {
                return true;
            }
            else if (((object)matrix1 == null && (object)matrix2 != null) || ((object)matrix1 != null && (object)matrix2 == null))
            {
                return false;
            }
            else
            {
                int i, j;
                int rows = matrix1.Rows;
                j = matrix1.Cols;
                if (rows == matrix2.Rows && j == matrix2.Cols)
                {
                    int cells = j * rows;
                    for (i = 0; i < cells; i++)
                    {
                        if (matrix1.a[i] != matrix2.a[i])
                        {
                            return false;
                        }
                    }
                    return true;
                }
                return false;
            }
        }
        unsafe public static implicit operator complex[,](CMatrix matrix)
        {
            return matrix.ToArray();
        }
        unsafe public static implicit operator CMatrix(complex[,] array)
        {
            return new CMatrix(array);
        }
        unsafe public complex[,] ToArray()
        {
            int i, j;
            complex[,] result = new complex[this.mRows, this.mCols];
            for (i = 0; i < this.mRows; i++)
            {
                for (j = 0; j < this.mCols; j++)
                {
                    // Column-major source index: with 3 rows, element (2, 1) is read from a[5].
                    result[i, j] = this.a[this.mRows * j + i];
                }
            }
            return result;
        }
        unsafe public Matrix Real()
        {
            Matrix result = new Matrix(this.mRows, this.mCols);
            // A complex is laid out as two doubles, real then imaginary, so stride 2 from offset 0
            // picks the real parts; Imag starts at offset 1.
            Module.cblas_dcopy(this.mCells, ((double*)a), 2, ((double*)result.a), 1);
            return result;
        }
        unsafe public Matrix Imag()
        {
            Matrix result = new Matrix(this.mRows, this.mCols);
            Module.cblas_dcopy(this.mCells, ((double*)a) + 1, 2, ((double*)result.a), 1);
            return result;
        }
        public static CMatrix Add(CMatrix matrix1, CMatrix matrix2)
        {
            return matrix1 + matrix2;
        }
        public static CMatrix Subtract(CMatrix matrix1, CMatrix matrix2)
        {
            return matrix1 - matrix2;
        }
        public static CMatrix Multiply(CMatrix matrix1, CMatrix matrix2)
        {
            return matrix1 * matrix2;
        }
        public static CMatrix Multiply(CMatrix matrix1, Matrix matrix2)
        {
            return matrix1 * matrix2;
        }
        public static CMatrix Multiply(CMatrix matrix, CVector vector)
        {
            return matrix * vector;
        }
        public static CMatrix Multiply(CMatrix matrix, complex scalar)
        {
            return matrix * scalar;
        }
        public static CMatrix Negate(CMatrix matrix)
        {
            return -matrix;
        }
        public static CMatrix Plus(CMatrix matrix)
        {
            // Unlike unary +, this returns an independent copy.
            return new CMatrix(matrix);
        }
        public bool IsEqual(CMatrix matrix)
        {
            // The tolerance scales with the largest absolute element; a largest |element| of 4
            // gives about 8.9e-16.
            double tolerance = this.Norm(NormType.MaxAbsValue) * 2.220446049250313E-16;
            return this.IsEqual(matrix, tolerance);
        }
        public unsafe complex[] Data
        {
            get
            {
                int i;
                complex[] result = new complex[this.mCells];
                for (i = 0; i < this.mCells; i++)
                {
                    result[i] = this.a[i];
                }
                return result;
            }
            set
            {
                int i;
                // value must hold at least mCells entries in column-major order. Extra entries are
                // ignored, and a shorter array throws partway through, after some elements were
                // already written.
                for (i = 0; i < this.mCells; i++)
                {
                    this.a[i] = value[i];
                }
            }
        }
        public int Rows
        {
            get
            {
                return this.mRows;
            }
            set
            {
                // Resize keeps the overlapping elements and zero-fills the rest.
                this.Resize(value, this.mCols);
            }
        }
        public int Cols
        {
            get
            {
                return this.mCols;
            }
            set
            {
                this.Resize(this.mRows, value);
            }
        }
        public bool IsSquare
        {
            get
            {
                return this.mRows == this.mCols;
            }
        }
        public void FillRandom()
        {
            // Gives whole numbers from 0 to 10: values are drawn in [0, 10) and rounded to 0
            // decimals, so 9.6 becomes 10.
            this.FillRandom(0.0, 10.0);
        }
        public void FillRandom(double lowerBound, double upperBound)
        {
            this.FillRandom(lowerBound, upperBound, 0);
        }
        unsafe public virtual object Clone()
        {
            // The pointer constructor copies every element, so the clone shares no memory.
            return new CMatrix(this.a, this.mRows, this.mCols);
        }
        unsafe public complex Trace()
        {
            int i;
            complex sum;
            int count = (this.mRows < this.mCols) ? this.mRows : this.mCols;
            sum = new complex(0.0);
            for (i = 0; i < count; i++)
            {
                // (mRows+1)*i steps along the diagonal; for a 3 by 2 matrix the indices are 0 and
                // 4.
                sum += this.a[(this.mRows + 1) * i];
            }
            return sum;
        }
        unsafe public CMatrix Transpose()
        {
            int i;
            CMatrix result = new CMatrix(this.mCols, this.mRows);
            for (i = 0; i < this.mCols; i++)
            {
                // Column i of the source is contiguous. Written with stride mCols from offset i,
                // it becomes row i of the mCols by mRows result. For a 2 by 3 source, column 1
                // (a[2], a[3]) goes to result indices 1 and 4.
                Module.cblas_zcopy(this.mRows, a + this.mRows * i, 1, result.a + i, this.mCols);
            }
            return result;
        }
        public CMatrix Times(CMatrix matrix)
        {
            return this * matrix;
        }
        public CMatrix Times(CVector vector)
        {
            return this * vector;
        }
        public CMatrix Times(complex scalar)
        {
            return this * scalar;
        }
        public CMatrix Inverse()
        {
            return new CLU(this).Inverse();
        }
        public CMatrix PseudoInverse()
        {
            return new CSVD(this).PseudoInverse();
        }
        public CMatrix PseudoInverse(double tolerance)
        {
            return new CSVD(this).PseudoInverse(tolerance);
        }
        unsafe public CVector Diagonal()
        {
            int min = (this.mRows < this.mCols) ? this.mRows : this.mCols;
            // Stride mRows+1 walks the main diagonal, min(rows, cols) elements long.
            return new CVector(this.a, min, this.mRows + 1);
        }
        public int Rank()
        {
            // Only the singular values are needed, so the SVD skips U and V.
            return new CSVD(this, true).Rank();
        }
        public complex Determinant()
        {
            return new CLU(this).Determinant();
        }
        unsafe public CMatrix ApplyFunction(ComplexFunction1Cmp function)
        {
            int i;
            complex* data;
            // Works on a copy, so this matrix stays unchanged; every ApplyFunction overload does
            // the same.
            CMatrix result = new CMatrix(this);
            data = result.a;
            for (i = 0; i < this.mCells; i++)
            {
                data[i] = function(data[i]);
            }
            return result;
        }
        unsafe public CMatrix ApplyFunction(ComplexFunction2Cmp function, complex value2)
        {
            int i;
            complex* data;
            CMatrix result = new CMatrix(this);
            data = result.a;
            for (i = 0; i < this.mCells; i++)
            {
                data[i] = function(data[i], value2);
            }
			return result;
        }
        unsafe public CMatrix ApplyFunction(ComplexFunction1Cmp1Int function, int value)
        {
            int i;
            complex* data;
            CMatrix result = new CMatrix(this);
            data = result.a;
            for (i = 0; i < this.mCells; i++)
            {
                data[i] = function(data[i], value);
            }
            return result;
        }
        unsafe public CMatrix ApplyFunction(ComplexFunction1Cmp2Int function)
        {
            int i;
            complex* data;
            CMatrix result = new CMatrix(this);
            data = result.a;
            for (i = 0; i < this.mCells; i++)
            {
                // Column-major decoding of the flat index, passed to the function as (col, row);
                // with 3 rows, i = 5 gives col 1, row 2.
                int col = i / this.mRows;
                int row = i % this.mRows;
                data[i] = function(data[i], col, row);
            }
            return result;
        }
        unsafe public CMatrix ApplyFunction(ComplexFunction2Cmp2Int function, complex value2)
        {
            int i;
            complex* data;
            CMatrix result = new CMatrix(this);
            data = result.a;
            for (i = 0; i < this.mCells; i++)
            {
                int col = i / this.mRows;
                int row = i % this.mRows;
                data[i] = function(data[i], value2, col, row);
            }
            return result;
        }
        /// <summary>
        /// Constructs a zero-filled matrix of rows by cols.
        /// </summary>
        /// <exception cref="InvalidSizeException">If rows or cols is less than 1.</exception>
        unsafe public CMatrix(int rows, int cols)
        {
            if (rows < 1 || cols < 1) throw new InvalidSizeException();
            this.mRows = rows;
            this.mCols = cols;
            this.mCells = rows * cols;
            this.a = (complex*)System.Runtime.InteropServices.Marshal.AllocHGlobal(this.mCells * sizeof(complex));
            if (this.a == null) throw new OutOfMemoryException();
            // AllocHGlobal memory is not zeroed, so every element is cleared here.
            for (int i = 0; i < this.mCells; i++) this.a[i] = complex.Zero;
        }
        unsafe public CMatrix(CMatrix matrix) : this(matrix.a, matrix.mRows, matrix.mCols)
        {
        }
        /// <summary>
        /// Builds the matrix from array[row, col].
        /// </summary>
        unsafe public CMatrix(complex[,] array) : this(array.GetLength(0), array.GetLength(1))
        {
            // array is indexed [row, col] while the buffer is column-major, hence the transposed
            // write.
            for (int i = 0; i < this.mRows; i++)
                for (int j = 0; j < this.mCols; j++)
                    this.a[this.mRows * j + i] = array[i, j];
        }
        /// <summary>
        /// Copies rows * cols column-major elements from data; nothing is shared with it.
        /// </summary>
        unsafe internal CMatrix(complex* data, int rows, int cols) : this(rows, cols)
        {
            Module.cblas_zcopy(this.mCells, data, 1, this.a, 1);
        }
        /// <summary>
        /// Restores a matrix written by <see cref="GetObjectData"/>.
        /// </summary>
        unsafe protected CMatrix(SerializationInfo info, StreamingContext context) : this(info.GetInt32("rows"), info.GetInt32("cols"))
        {
            // Copies 2*mCells doubles, the interleaved real and imaginary parts, into the freshly
            // allocated buffer; the stored array must be at least that long.
            System.Runtime.InteropServices.Marshal.Copy((double[])info.GetValue("data", typeof(double[])), 0, (IntPtr)this.a, 2 * this.mCells);
        }
        /// <summary>
        /// Writes the size and the column-major values as one double[], real then imaginary part.
        /// </summary>
        unsafe public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            double[] data = new double[2 * this.mCells];
            System.Runtime.InteropServices.Marshal.Copy((IntPtr)this.a, data, 0, data.Length);
            info.AddValue("rows", this.mRows);
            info.AddValue("cols", this.mCols);
            info.AddValue("data", data);
        }
        /// <exception cref="IndexOutOfBoundsException">If the indices are outside the matrix.</exception>
        unsafe public complex this[int row, int col]
        {
            get
            {
                if (row < 0 || row >= this.mRows || col < 0 || col >= this.mCols) throw new IndexOutOfBoundsException();
                // Column-major: in a 3 by 4 matrix, element (1, 2) is at 3*2+1 = 7.
                return this.a[this.mRows * col + row];
            }
            set
            {
                if (row < 0 || row >= this.mRows || col < 0 || col >= this.mCols) throw new IndexOutOfBoundsException();
                this.a[this.mRows * col + row] = value;
            }
        }
        /// <summary>
        /// Keeps the elements both sizes share and sets the new ones to zero.
        /// </summary>
        unsafe public void Resize(int rows, int cols)
        {
            // Example: going from 2 by 3 to 3 by 2 copies two elements of each of the first two
            // columns, from old offset 2*j to new offset 3*j.
            CMatrix resized = new CMatrix(rows, cols);
            int minRows = Math.Min(rows, this.mRows);
            for (int j = 0; j < Math.Min(cols, this.mCols); j++)
                Module.cblas_zcopy(minRows, this.a + this.mRows * j, 1, resized.a + rows * j, 1);
            // The old buffer is freed and the new one adopted, and only then are the sizes
            // updated, because the copy above needed the old row count as its stride.
            System.Runtime.InteropServices.Marshal.FreeHGlobal((IntPtr)this.a);
            this.a = resized.a;
            this.mRows = rows;
            this.mCols = cols;
            this.mCells = rows * cols;
        }
        /// <summary>
        /// Applies op to each pair of elements of two matrices of the same size.
        /// </summary>
        unsafe private static CMatrix ElementWise(CMatrix matrix1, CMatrix matrix2, ComplexFunction2Cmp op)
        {
            // Only matrices of the same size combine; otherwise SizeMismatchException is thrown.
            if (matrix1.mRows != matrix2.mRows || matrix1.mCols != matrix2.mCols) throw new SizeMismatchException();
            CMatrix result = new CMatrix(matrix1.mRows, matrix1.mCols);
            for (int i = 0; i < result.mCells; i++)
                result.a[i] = op(matrix1.a[i], matrix2.a[i]);
            return result;
        }
        public static CMatrix operator +(CMatrix matrix1, CMatrix matrix2)
        {
            return ElementWise(matrix1, matrix2, (x, y) => x + y);
        }
        public static CMatrix operator -(CMatrix matrix1, CMatrix matrix2)
        {
            return ElementWise(matrix1, matrix2, (x, y) => x - y);
        }
        public static CMatrix operator -(CMatrix matrix)
        {
            return matrix.ApplyFunction(x => -x);
        }
        /// <summary>
        /// Uses BLAS routine "zgemm".
        /// </summary>
        /// <exception cref="SizeMismatchException">If the columns of matrix1 differ from the rows of matrix2.</exception>
        unsafe public static CMatrix operator *(CMatrix matrix1, CMatrix matrix2)
        {
            if (matrix1.mCols != matrix2.mRows) throw new SizeMismatchException();
            int m = matrix1.mRows, n = matrix2.mCols, k = matrix1.mCols;
            sbyte trans = (sbyte)'N';
            complex alpha = complex.One, beta = complex.Zero;
            CMatrix result = new CMatrix(m, n);
            // No transposes, alpha 1 and beta 0 give result = matrix1 * matrix2. The leading
            // dimensions m, k and m are the column-major row counts of the three matrices.
            Module.zgemm(&trans, &trans, &m, &n, &k, (_MKL_Complex16*)&alpha, (_MKL_Complex16*)matrix1.a, &m, (_MKL_Complex16*)matrix2.a, &k, (_MKL_Complex16*)&beta, (_MKL_Complex16*)result.a, &m);
            return result;
        }
        /// <summary>
        /// The result is a matrix of one column.
        /// </summary>
        public static CMatrix operator *(CMatrix matrix, CVector vector)
        {
            // The vector becomes a one-column matrix, so the product is rows by 1.
            return matrix * vector.ToCMatrix();
        }
        public static CMatrix operator *(CMatrix matrix, complex scalar)
        {
            return matrix.ApplyFunction(x => x * scalar);
        }
        /// <summary>
        /// Uses LAPACK routine "zlange".
        /// </summary>
        unsafe public double Norm(NormType type)
        {
            // The NormType value indexes this string. It must run 0 to 3 in the order max-abs,
            // one, infinity, Frobenius to give zlange's letters M, 1, I, F.
            sbyte norm = (sbyte)"M1IF"[(int)type];
            int m = this.mRows, n = this.mCols;
            // zlange needs a work array of at least mRows doubles for the infinity norm.
            double[] work = new double[this.mRows];
            fixed (double* w = work)
            {
                return Module.zlange(&norm, &m, &n, (_MKL_Complex16*)this.a, &m, w);
            }
        }
        /// <summary>
        /// Compares real and imaginary parts separately; the sign of the tolerance is ignored.
        /// </summary>
        unsafe public bool IsEqual(CMatrix matrix, double tolerance)
        {
            double tol = Math.Abs(tolerance);
            if (matrix.mRows != this.mRows || matrix.mCols != this.mCols)
            {
                return false;
            }
            for (int i = 0; i < this.mCells; i++)
            {
                // A pair within tolerance in both parts counts as equal even when the complex
                // distance is larger. With tolerance 1e-10, parts differing by 1e-10 each still
                // pass.
                if (Math.Abs(matrix.a[i].Real - this.a[i].Real) > tol || Math.Abs(matrix.a[i].Imag - this.a[i].Imag) > tol)
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Draws the real and the imaginary part of each element as Matrix.FillRandom does.
        /// </summary>
        unsafe public void FillRandom(double lowerBound, double upperBound, int decimals)
        {
            double range = upperBound - lowerBound;
            // Uses the shared generator of RandomServer, so successive fills continue one
            // sequence.
            Random random = RandomServer.GetRandom();
            for (int i = 0; i < this.mCells; i++)
            {
                this.a[i].Real = Math.Round((random.NextDouble() * range) + lowerBound, decimals);
                this.a[i].Imag = Math.Round((random.NextDouble() * range) + lowerBound, decimals);
            }
        }
        /// <summary>
        /// The conjugate transpose.
        /// </summary>
        unsafe public CMatrix Adjoint()
        {
            CMatrix result = this.Transpose();
            // Negating the imaginary parts of the transpose conjugates it.
            for (int i = 0; i < result.mCells; i++) result.a[i].Imag = -result.a[i].Imag;
            return result;
        }
    }
}
