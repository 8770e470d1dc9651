using System;

using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// A bi-dimensional array class.
	///
	/// The array is implemented as a one-dimensional array referenced by a pointer.
	/// Key routines are implemented with calls native BLAS (Basic Linear Algebra
	/// Subroutines) and LAPACK (Linear Algebra PACKage) subroutines.
	/// </summary>
	/// <remarks>
	/// Use this class whenever you need matrix operations.
	///
	/// Access to the elements of the matrix is zero based, meaning m[0, 0] identifies
	/// the first element in the matrix.
	///
	/// Remember to call the base class destructor when you create a sub-class of Matrix.
	/// </remarks>
	[Serializable]
	unsafe public partial class Matrix : ICloneable, ISerializable
	{
		/// <summary>
		/// Elements are stored column by column: element (row, col) lives at a[mRows * col + row],
		/// and every loop and BLAS stride in this class relies on that layout.
		/// </summary>
		internal int mCols;
		internal int mRows;

		/// <summary>
		/// Always mRows * mCols, the length of the block that a points to.
		/// </summary>
		[NonSerialized] internal int mCells;
		/// <summary>
		/// Raw storage that is not serialized; the element values are written through the
		/// ISerializable implementation instead.
		/// </summary>
		[NonSerialized] internal double* a;

		/// <summary>
		/// Adds two matrices.
		///
		/// Example: Matrix result = matrix1 + matrix2;
		/// </summary>
		/// <param name="matrix1"> The left matrix. </param>
		/// <param name="matrix2"> The right matrix. </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix operator +(Matrix matrix1, Matrix matrix2)
		{
			int  m, n;
			double  *p1, p2;

			m = matrix1.Rows;
			n = matrix1.Cols;

			// Both operands must have identical dimensions; otherwise SizeMismatchException is
			// thrown and no result is allocated.
			if (m == matrix2.Rows && n == matrix2.Cols)
			{
				int  mn;
				double  *d;
				double  *dp;

				Matrix  result = new Matrix(m, n);

				mn = n * m;

				p1 = matrix1.a;
				p2 = matrix2.a;

				// Both operands share the same column-major layout, so one linear walk over mn
				// cells adds matching elements without computing any row or column index.
				for (d = result.a, dp = result.a + mn; d < dp; ++d, ++p1, ++p2)
				{
					*d = *p2 + *p1;
				}

				return result;
			}
			throw new SizeMismatchException();
		}

		/// <summary>
		/// Subtracts two matrices
		///
		/// Example: Matrix result = matrix1 - matrix2;
		/// </summary>
		/// <param name="matrix1"> Left matrix </param>
		/// <param name="matrix2"> Right matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix operator -(Matrix matrix1, Matrix matrix2)
		{
			int  m, n;
			double  *p1, p2;

			m = matrix1.Rows;
			n = matrix1.Cols;

			// Both operands must have identical dimensions; otherwise SizeMismatchException is
			// thrown.
			if (m == matrix2.Rows && n == matrix2.Cols)
			{
				int  mn;
				double  *d;
				double  *dp;

				Matrix  result = new Matrix(m, n);

				mn = n * m;

				p1 = matrix1.a;
				p2 = matrix2.a;

				// Order matters here: each cell is matrix1 minus matrix2, walked linearly over the
				// shared layout.
				for (d = result.a, dp = result.a + mn; d < dp; ++d, ++p1, ++p2)
				{
					*d = *p1 - *p2;
				}
				return result;
			}
			throw new SizeMismatchException();
		}

		/// <summary>
		/// Multiples the matrix by a scalar value.
		///
		/// Example: Matrix result = 5.78 * matrix;
		///
		/// Uses BLAS routine "dscal".
		/// </summary>
		/// <param name="scalar"> The scalar value </param>
		/// <param name="matrix"> The matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix operator *(Matrix matrix, double scalar)
		{
			// Scaling happens in place on the copy, so the operand itself is left unchanged.
			Matrix  result = new Matrix(matrix);
			// Stride 1 over all mCells treats the whole matrix as one flat vector; this is valid
			// only because the storage is contiguous.
			Module.cblas_dscal(result.mCells, scalar, result.a, 1);
			return result;
		}

		/// <summary>
		/// Multiples the matrix by a scalar value.
		///
		/// Example: Matrix result = matrix * 5.78;
		/// </summary>
		/// <param name="matrix"> The matrix </param>
		/// <param name="scalar"> The scalar value </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix operator *(double scalar, Matrix matrix)
		{
			return matrix * scalar;
		}

		/// <summary>
		/// Negates a matrix.
		///
		/// Example: Matrix result = -matrix;
		///
		/// </summary>
		/// <param name="matrix"> The matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix operator -(Matrix matrix)
		{
			int   m, n;
			int  mn;

			double  *p1, d, dp;

			m = matrix.Rows;
			n = matrix.Cols;

			Matrix  result = new Matrix(m, n);

			mn  = m * n;
			p1 = matrix.a;

			for (d = result.a, dp = result.a + mn; d < dp; ++d, ++p1)
			{
				*d = -(*p1);
			}
			return result;
		}

		/// <summary>
		/// Represents the unary plus operator on the given Matrix.
		///
		/// Example: Matrix result = +matrix;
		/// </summary>
		/// <param name="matrix"> the given Matrix </param>
		/// <returns> the target Matrix </returns>
		public static Matrix operator +(Matrix matrix)
		{
			// Returns the same instance, not a copy; use Plus to get an independent matrix.
			return matrix;
		}

		/// <summary>
		/// Tests if all the elements in the two matrices are identical. Matrices that are
		/// not the same size are not considered equal.
		///
		/// Example: bool identical = (matrix1 == matrix2);
		/// </summary>
		/// <param name="matrix1"> The first matrix </param>
		/// <param name="matrix2"> The second matrix </param>
		/// <returns> true if the matrices are identical, false otherwise.</returns>
		public static bool operator ==(Matrix matrix1, Matrix matrix2)
		{
			// The casts to object avoid recursing into this operator; two nulls compare equal.
			if ((object)matrix1 == null && (object)matrix2 == null)
			{
				return true;
			}
			// Exactly one operand is null.
			if (((object)matrix1 == null) ^ ((object)matrix2 == null))
			{
				return false;
			}

			int  size;
			int  m, n, index;

			m = matrix1.Rows;
			n = matrix1.Cols;

			if (m == matrix2.Rows && n == matrix2.Cols)
			{
				size = n * m;

				for (index = 0; index < size; ++index)
				{
					// Exact bitwise-value comparison with no tolerance, so a NaN element makes the
					// matrices unequal; use IsEqual for comparisons within a tolerance.
					if (matrix1.a[index] != matrix2.a[index])
					{
						return false;
					}
				}

				return true;
			}
			return false;
		}

		/// <summary>
		/// Tests if any element in the first matrix is not equal to the corresponding
		/// element in the second matrix.
		///
		/// Example: bool different = (matrix1 != matrix2);
		/// </summary>
		/// <param name="matrix1"> The first matrix </param>
		/// <param name="matrix2"> The second matrix </param>
		/// <returns> true if the matrices are different, false otherwise </returns>
		public static bool operator !=(Matrix matrix1, Matrix matrix2)
		{
			return !(matrix1 == matrix2);
		}

		/// <summary>
		/// Implicit type conversion from Matrix to a two-dimensional array.
		///
		/// Example:
		///	double[,] array = matrix;
		///
		/// Or, you could use ToArray() explicitly:
		/// double[,] array = matrix.ToArray();
		/// </summary>
		public static implicit operator double[,] (Matrix matrix)
		{
			return matrix.ToArray();
		}

		/// <summary>
		/// Implicit type conversion from a two-dimensional array to a Matrix.
		///
		/// Example:
		/// Matrix matrix = (Matrix)array;
		/// </summary>
		public static implicit operator Matrix (double[,] array)
		{
			return new Matrix(array);
		}

		/// <summary>
		/// Adds two matrices.
		/// </summary>
		/// <param name="matrix1"> The left matrix </param>
		/// <param name="matrix2"> The right matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Add(Matrix matrix1, Matrix matrix2)
		{
			return matrix1 + matrix2;
		}

		/// <summary>
		/// Subtracts two matrices.
		/// </summary>
		/// <param name="matrix1"> Left matrix </param>
		/// <param name="matrix2"> Right matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Subtract(Matrix matrix1, Matrix matrix2)
		{
			return matrix1 - matrix2;
		}

		/// <summary>
		/// Multiplies two matrices.
		/// </summary>
		/// <param name="matrix1"> Left matrix </param>
		/// <param name="matrix2"> Right matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Multiply(Matrix matrix1, Matrix matrix2)
		{
			return matrix1 * matrix2;
		}

		/// <summary>
		/// Multiplies a matrix by a vector.
		/// </summary>
		/// <param name="matrix"> The matrix </param>
		/// <param name="vector"> The vector </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Multiply(Matrix matrix, Vector vector)
		{
			return matrix * vector;
		}

		/// <summary>
		/// Multiplies a matrix by a scalar value.
		///
		/// Uses BLAS routine "dscal".
		/// </summary>
		/// <param name="matrix"> The matrix </param>
		/// <param name="scalar"> The scalar value </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Multiply(Matrix matrix, double scalar)
		{
			return matrix * scalar;
		}

		/// <summary>
		/// Negates a matrix.
		/// </summary>
		/// <param name="matrix"> The matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Negate(Matrix matrix)
		{
			return -matrix;
		}

		/// <summary>
		/// Returns a copy of the matrix.
		/// </summary>
		/// <param name="matrix"> The matrix </param>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public static Matrix Plus(Matrix matrix)
		{
			return new Matrix(matrix);
		}

		/// <summary>
		/// Tests if the two matrices are equal to each other element-by-element up to
		/// the specified tolerance.
		/// </summary>
		/// <param name="matrix"> The matrix for comparison </param>
		/// <returns> true if the matrices are equal up to the specified tolerance,
		/// false otherwise.</returns>
		public bool IsEqual(Matrix matrix)
		{
			// Tolerance is the largest absolute element times the double machine epsilon (2^-52).
			// For example, a largest magnitude of 1000 gives a tolerance of about 2.2e-13.
			double  tolerance = this.Norm(NormType.MaxAbsValue) * 2.220446049250313e-16;
			return IsEqual(matrix, tolerance);
		}

		/// <summary>
		/// Tests if the two matrices are equal to each other up to the specified
		/// tolerance.
		/// </summary>
		/// <param name="matrix"> The matrix for comparison </param>
		/// <param name="tolerance"> The tolerance </param>
		/// <returns> true if the matrices are equal up to the specified tolerance,
		/// false otherwise.</returns>
		public bool IsEqual(Matrix matrix, double tolerance)
		{
			int  index;
			double  tol;
			double  *doublePtr;

			doublePtr = matrix.a;
			// The sign of the tolerance is ignored, so -1e-9 behaves like 1e-9.
			tol = Math.Abs(tolerance);

			// Matrices that are not the same size are not equal, as with the == operator.
			if (matrix.mRows != mRows || matrix.mCols != mCols)
			{
				return false;
			}

			for (index = 0; index < mCells; ++index)
			{
				if (Math.Abs(doublePtr[index] - a[index]) > tol)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Tests if the matrix is symmetrical.
		/// </summary>
		/// <returns> true if the matrix is symmetrical, false otherwise.</returns>
		public bool IsSymmetric()
		{
			if (mRows != mCols)
			{
				return false;
			}

			int  row, col;

			// Compares only the strict lower triangle against its mirror. The diagonal is skipped,
			// and a non-square matrix is rejected before this loop.
			for (col = 0; col < mCols; ++col)
			{
				for (row = col + 1; row < mRows; ++row)
				{
					if (a[mRows * col + row] != a[mRows * row + col])
					{
						return false;
					}
				}
			}

			return true;
		}

		/// <value> An array containing the elements in the matrix.</value>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public double[] Data
		{
			get
			{
				int  index;
				double  *dataPtr;

				dataPtr = this.a; // Pointer to the first matrix element
				// Returns a copy in column-major order: for a 2x2 matrix the order is (0,0),
				// (1,0), (0,1), (1,1).
				double[]  resultArray = new double[mCells];

				for (index = 0; index < mCells; ++index)
				{
					resultArray[index] = dataPtr[index];
				}

				return resultArray;
			}
			set
			{
				int  index;
				double  *dataPtr;

				dataPtr = a; // Pointer to the first matrix element

				// The caller's array must hold at least mCells values in column-major order; the
				// dimensions are not changed.
				for (index = 0; index < mCells; ++index)
				{
					dataPtr[index] = value[index];
				}
			}
		}

		/// <value> The number of rows in the matrix. </value>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public int Rows
		{
			get
			{
				return mRows;
			}
			set
			{
				// Rows and Cols setters resize the matrix instead of only reporting a new value.
				this.Resize(value, mCols);
			}
		}

		/// <value> The number of columns in the matrix.</value>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public int Cols
		{
			get
			{
				return mCols;
			}
			set
			{
				this.Resize(mRows, value);
			}
		}

		/// <value> true if the matrix is square (number of rows and columns are the same), false otherwise.</value>
		public bool IsSquare
		{
			get
			{
				return mRows == mCols;
			}
		}

		/// <summary>
		/// Returns a two-dimensional array holding the elements of the matrix.
		/// </summary>
		/// <returns>The new array.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public double[,] ToArray()
		{
			int  row, col;
			double  *doublePtr;

			double  [,]  resultArray = new double[mRows,mCols];

			doublePtr = a; // Pointer to the first matrix element

			for (row = 0; row < mRows; ++row)
			{
				for (col = 0; col < mCols; ++col)
				{
					// Converts from column-major storage into row/column indexing of the managed
					// array.
					resultArray[row, col] = doublePtr[mRows*col + row];
				}
			}

			return resultArray;
		}

		/// <summary>
		/// Returns a complex matrix whose real part is the value of this matrix and
		/// whose imaginary part is 0.
		/// </summary>
		/// <returns> The target complex matrix.
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		/// </returns>
		public CMatrix ToCMatrix()
		{
			CMatrix  cm = new CMatrix(mRows, mCols);
			// Stride 2 on the destination writes every second double, which fills the real slots
			// of the complex storage; the imaginary slots keep the values given to them by the
			// CMatrix constructor.
			Module.cblas_dcopy(mCells, a, 1, (double *)(cm.a), 2);
			return cm;
		}

		/// <summary>
		/// Fills the matrix with random numbers in the range of [0.0 10.0].
		/// </summary>
		public void FillRandom()
		{
			FillRandom(0.0, 10.0, 0);
		}

		/// <summary>
		/// Fills the matrix with random numbers in the range of [lowerBound upperBound].
		/// </summary>
		/// <param name="lowerBound"> The lower bound </param>
		/// <param name="upperBound"> The upper bound </param>
		public void FillRandom(double lowerBound, double upperBound)
		{
			FillRandom(lowerBound, upperBound, 0);
		}

		/// <summary>
		/// Fills the matrix with random numbers in the range of [lowerBound upperBound].
		/// </summary>
		/// <param name="lowerBound"> The lower bound </param>
		/// <param name="upperBound"> The upper bound </param>
		/// <param name="decimals"> The number of decimals </param>
		public void FillRandom(double lowerBound, double upperBound, int decimals)
		{
			int  i;
			double  range;
			double  *doublePtr;
			Random  random;

			range = upperBound - lowerBound;
			// Uses a generator shared through RandomServer rather than a new Random, so repeated
			// calls in quick succession do not repeat the same sequence.
			random = RandomServer.GetRandom();

			doublePtr = a; // Pointer to the first matrix element

			for (i = 0; i < mCells; ++i)
			{
				// NextDouble lies in [0, 1), and rounding to the given number of decimals can then
				// push a value up to upperBound. For example, with bounds 0 and 10 and 0 decimals
				// the possible values are 0 through 10.
				doublePtr[i] = Math.Round((random.NextDouble() * range) + lowerBound, decimals);
			}
		}

		/// <summary>
		/// Changes the rows in the matrix so that the values in the first
		/// column of the matrix are sorted.
		/// </summary>
		/// <remarks>
		/// Same as calling SortRows(0, Matrix.SortOrder.Ascending, order)
		/// </remarks>
		public void SortRows()
		{
			int[]  indices;
			SortRows(0, SortOrder.Ascending, out indices);
		}

		/// <summary>
		/// Changes the rows in the matrix so that the values in the specified
		/// column are sorted.
		/// </summary>
		/// <param name="col"> Column index</param>
		/// <remarks>
		/// Same as calling SortRows(col, Matrix.SortOrder.Ascending, order)
		/// </remarks>
		public void SortRows(int col)
		{
			int[]  indices;
			SortRows(col, SortOrder.Ascending, out indices);
		}

		/// <summary>
		/// Changes the rows in the matrix so that the values in the specified
		/// column are sorted in the specified order.
		/// </summary>
		/// <param name="col"> Column index.</param>
		/// <param name="order"> The sort order</param>
		/// <remarks>
		/// Same as calling SortRows(col, order, indices)
		/// </remarks>
		public void SortRows(int col, SortOrder order)
		{
			int[]  indices;
			SortRows(col, order, out indices);
		}

		/// <summary>
		/// Reorders whole columns so that row 0 becomes ascending; this is the column counterpart
		/// of SortRows.
		/// </summary>
		public void SortCols()
		{
			int[]  indices;
			SortCols(0, SortOrder.Ascending, out indices);
		}
		public void SortCols(int row)
		{
			int[]  indices;
			SortCols(row, SortOrder.Ascending, out indices);
		}
		public void SortCols(int row, SortOrder order)
		{
			int[]  indices;
			SortCols(row, order, out indices);
		}

		/// <summary>
		/// Normalizes all the columns in the matrix by multiplying the values
		/// in each column by the specified constant.
		///
		/// Uses BLAS routine "dscal".
		/// </summary>
		/// <param name="mode"> Type of value constant to used for normalizing</param>
		public void NormalizeCols(NormalizeMode mode)
		{
			int  col, row, index1;
			double  quotient;
			double  cons;  // Constant value
			int  rpt; // One past the end of the column
			int  index2;
			if (mode == NormalizeMode.MaximumOne)
			{
				for (col = 0; col < mCols; ++col)
				{
					// cblas_idamax returns the zero-based offset within the column of the element
					// with the largest absolute value.
					index1 = (int)Module.cblas_idamax(mRows, &a[col * mRows], 1);
					// Divides by the signed value, so the dominant element becomes exactly 1. For
					// example, the column (2, -4) becomes (-0.5, 1).
					cons = a[mRows * col + index1];
					// A zero maximum means the column is all zeros; it is left untouched to avoid
					// dividing by zero.
					if (cons != 0.0)
					{
						cons = 1.0 / cons;
						Module.cblas_dscal(mRows, cons, &a[col * mRows], 1);
					}
				}
				return;
			}
			if (mode == NormalizeMode.UnitLength)
			{
				for (col = 0; col < mCols; ++col)
				{
					// The dot product of the column with itself is its squared Euclidean length.
					// For example, (3, 4) gives 25, so the column is scaled by 1/5.
					cons = Module.cblas_ddot(mRows, &a[col * mRows], 1, &a[col * mRows], 1);
					if (cons != 0.0)
					{
						cons = 1.0 / Math.Sqrt(cons);
						Module.cblas_dscal(mRows, cons, &a[col * mRows], 1);
					}
				}
				return;
			}
			if (mode == NormalizeMode.ZScores)
			{
				for (col = 0; col < mCols; ++col)
				{
					// index1 is the offset of this column's first element and rpt is one past its
					// last.
					index1 = mRows * col;
					rpt = mRows + index1;
					cons = 0.0;
					index2 = index1;
					if (index1 < rpt)
					{
						do
						{
							cons = a[index2] + cons;
							++index2;
						} while (index2 < rpt);
					}
					// Column mean.
					cons = cons / mRows;
					quotient = 0.0;
					row = index1;
					if (index1 < rpt)
					{
						do
						{
							a[row] = a[row] - cons;
							// Accumulates squared deviations after centering the value in place.
							quotient = a[row] * a[row] + quotient;
							++row;
						} while (row < rpt);
						if (quotient != 0.0)
						{
							// Divides by mRows, not mRows - 1, so this is the population standard
							// deviation. For example, (1, 2, 3) has mean 2 and squared deviations
							// summing to 2, so the centered values (-1, 0, 1) are scaled by
							// 1/sqrt(2/3).
							quotient = 1.0 / Math.Sqrt(quotient / mRows);
							Module.cblas_dscal(mRows, quotient, &a[index1], 1);
						}
					}
				}
			}
		}

		/// <summary>
		/// Normalizes all rows in the matrix by multiplying the values in
		/// each row by the specified constant.
		///
		/// Uses BLAS routine "dscal".
		/// </summary>
		/// <param name="mode"> Type of value to be used for normalizing</param>

		public void NormalizeRows(NormalizeMode mode)
		{
			int  index, row, maxIndex;
			double  quotient, cons;

			if (mode == NormalizeMode.MaximumOne)
			{
				for (row = 0; row < mRows; ++row)
				{
					// A row is strided by mRows in column-major storage, so the BLAS calls use
					// increment mRows starting at &a[row].
					maxIndex = (int)Module.cblas_idamax(mCols, &a[row], mRows);
					// maxIndex is a column number, which is converted back to a storage offset
					// here.
					cons = a[mRows * maxIndex + row];
					if (cons != 0.0)
					{
						cons = 1.0 / cons;
						Module.cblas_dscal(mCols, cons, &a[row], mRows);
					}
				}

				return;
			}
			if (mode == NormalizeMode.UnitLength)
			{
				for (row = 0; row < mRows; ++row)
				{
					cons = Module.cblas_ddot(mCols, &a[row], mRows, &a[row], mRows);
					if (cons != 0.0)
					{
						cons = 1.0 / Math.Sqrt(cons);
						Module.cblas_dscal(mCols, cons, &a[row], mRows);
					}
				}
				return;
			}
			if (mode == NormalizeMode.ZScores)
			{
				for (row = 0; row < mRows; ++row)
				{
					cons = 0.0;
					// Steps across the row by adding mRows each time.
					for (index = row; index < mCells; index += mRows)
					{
						cons = a[index] + cons;
					}
					// Row mean, taken over the mCols entries in the row.
					cons = cons / mCols;
					quotient = 0.0;
					if (row < mCells)
					{
						for (index = row; index < mCells; index += mRows)
						{
							a[index] = a[index] - cons;
							quotient = a[index] * a[index] + quotient;
						}
						if (quotient != 0.0)
						{
							// Divides by mCols, giving the population standard deviation of the
							// row.
							quotient = 1.0 / Math.Sqrt(quotient / mCols);
							Module.cblas_dscal(mCols, quotient, &a[row], mRows);
						}
					}
				}
			}
		}

		/// <summary>
		/// Gets a clone of the current matrix.
		///
		/// Key implementation routine.
		/// </summary>
		/// <returns> A copy of the matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public virtual object Clone()
		{
			return new Matrix(a, mRows, mCols);
		}

		/// <summary>
		/// Returns the inverse of a non-singular matrix.
		/// </summary>
		/// <returns> The result of the operation.</returns>
		/// <exception cref="SingularMatrixException">Thrown if the matrix is singular.</exception>
		public Matrix Inverse()
		{
			// The LU factorization is computed once and used both for the singularity check and
			// for the inverse.
			LU  lu = new LU(this);
			if (lu.IsSingular)
			{
				throw new SingularMatrixException();
			}
			return lu.Inverse();
		}

		/// <summary>
		/// Computes the Moore-Penrose pseudoinverse of a matrix.
		/// </summary>
		/// <returns> The Moore-Penrose pseudoinverse of the matrix.</returns>
		/// <exception cref="OperationFailedException">Thrown if the operation fails.</exception>
		public Matrix PseudoInverse()
		{
			SVD  svd = new SVD(this);
			if (svd.Succeeded)
			{
				return svd.PseudoInverse();
			}
			else
			{
				throw new OperationFailedException("Operation failed.");
			}
		}

		/// <summary>
		/// Computes the Moore-Penrose pseudoinverse of a matrix.
		/// </summary>
		/// <returns> The Moore-Penrose pseudoinverse of the matrix.</returns>
		/// <exception cref="OperationFailedException">Thrown if the operation fails.</exception>
		public Matrix PseudoInverse(double tolerance)
		{
			SVD  svd = new SVD(this);
			if (svd.Succeeded)
			{
				return svd.PseudoInverse(tolerance);
			}
			else
			{
				throw new OperationFailedException("Operation failed.");
			}
		}

		/// <summary>
		/// Returns a Matrix object that is the transpose of the current matrix.
		///
		/// Uses BLAS routine "dcopy".
		/// </summary>
		/// <returns> The transpose of the current matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix Transpose()
		{
			int col;
			Matrix  result = new Matrix(mCols, mRows);

			for (col = 0; col < mCols; ++col)
			{
				// Each source column is contiguous; it is written as row col of the result, whose
				// elements are mCols apart.
				Module.cblas_dcopy(mRows, a + mRows*col, 1, result.a + col, mCols);
			}

			return result;
		}

		/// <summary>
		/// Product of a matrix and another matrix. This operation is the same as the *
		/// operator.
		/// </summary>
		/// <param name="matrix"> The other matrix</param>
		/// <returns> Product of multiplication.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix Times(Matrix matrix)
		{
			return this * matrix;
		}

		/// <summary>
		/// Product of a matrix and a vector. The operation is the same as the * operator.
		/// </summary>
		/// <param name="vector"> The vector </param>
		/// <returns> Product of multiplication.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix Times(Vector vector)
		{
			return this * vector;
		}

		/// <summary>
		/// Product of a matrix and a scalar. The operation is the same as the * operator.
		///
		/// Uses BLAS routine "dscal".
		/// </summary>
		/// <param name="scalar"> The scalar </param>
		/// <returns> Product of multiplication.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix Times(double scalar)
		{
			return this * scalar;
		}

		/// <summary>
		/// Returns a vector that is the diagonal of the matrix.
		/// </summary>
		/// <value> The diagonal of the matrix.</value>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Vector Diagonal()
		{
			int len = Math.Min(mRows, mCols);
			// Stride mRows + 1 steps along the diagonal. For example, a 3x3 matrix uses offsets 0,
			// 4 and 8; the length is the smaller dimension.
			return new Vector(a, len, mRows + 1);
		}

		/// <summary>
		/// Returns the trace (sum of the diagonal elements) of the matrix.
		/// </summary>
		/// <returns> The trace of the matrix.</returns>
		public double Trace()
		{
			int  i;
			double  sum;
			int  count;

			// For a non-square matrix, only the leading min(rows, cols) diagonal is summed.
			count = Math.Min(mRows, mCols);
			sum = 0.0;
			for (i = 0; i < count; ++i)
			{
				sum = a[(mRows + 1)*i] + sum;
			}

			return sum;
		}

		/// <summary>
		/// The determinant.
		/// </summary>
		/// <returns> The determinant.</returns>
		public double Determinant()
		{
			return new LU(this).Determinant();
		}

		/// <summary>
		/// Returns the rank of this matrix.
		/// </summary>
		/// <returns> The rank of this matrix.</returns>
		public int Rank()
		{
			 // The true argument requests an SVD variant used only for the rank; its exact meaning
			 // is defined by SVD.
			 SVD  svd = new SVD(this, true);
			 if (svd.Succeeded)
			 {
				 return svd.Rank();
			 }
			 throw new OperationFailedException("Operation failed.");
		}

		/// <summary>
		/// Returns a copy of the matrix where a given function has been applied to each
		/// element of the matrix, A = f(A).
		/// </summary>
		/// <param name="function"> The function </param>
		/// <returns> The new matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix ApplyFunction(DoubleFunction1Dbl function)
		{
			int  index;
			double  *ptr;

			// The function is applied to a copy, so this matrix is left unchanged.
			Matrix  result = new Matrix(this);
			ptr = result.a;

			for (index = 0; index < mCells; ++index)
			{
				ptr[index] = function.Invoke(ptr[index]);
			}
			return result;
		}

		/// <summary>
		/// Returns a copy of the matrix where a given function has been applied to each
		/// element of the matrix, A = f(A).
		/// </summary>
		/// <param name="function"> The function </param>
		/// <param name="value2"> The second argument </param>
		/// <returns> The new matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix ApplyFunction(DoubleFunction2Dbl function, double value2)
		{
			int  index;
			double  *ptr;

			Matrix  result = new Matrix(this);
			ptr = result.a;

			for (index = 0; index < mCells; ++index)
			{
				ptr[index] = function.Invoke(ptr[index], value2);
			}
			return result;
		}

		/// <summary>
		/// Returns a copy of the matrix where a given function has been applied to each
		/// element of the matrix, A = f(A).
		/// </summary>
		/// <param name="function"> The function </param>
		/// <param name="value"> The second argument </param>
		/// <returns> The new matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix ApplyFunction(DoubleFunction1Dbl1Int function, int value)
		{
			int  index;
			double  *ptr;

			Matrix  result = new Matrix(this);

			ptr = result.a;

			for (index = 0; index < mCells; ++index)
			{
				ptr[index] = function.Invoke(ptr[index], value);
			}
			return result;
		}

		/// <summary>
		/// Returns a copy of the matrix where a given function has been applied to each
		/// element of the matrix, A = f(A). The function uses the index of the matrix
		/// element as second and third parameter.
		/// </summary>
		/// <param name="function"> The function </param>
		/// <returns> The new matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix ApplyFunction(DoubleFunction1Dbl2Int function)
		{
			int  index;
			int  col, row;
			double  *ptr;

			Matrix  result = new Matrix(this);
			ptr = result.a;

			for (index = 0; index < mCells; ++index)
			{
				// In column-major order the column is the quotient and the row the remainder. Note
				// that col is passed to the function before row.
				col = index / mRows;
				row = index % mRows;
				ptr[index] = function.Invoke(ptr[index], col, row);
			}
			return result;
		}

		/// <summary>
		/// Returns a copy of the matrix where a given function has been applied to each
		/// element of the matrix, A = f(A). The function uses the index of the matrix
		/// element as third and fourth parameter.
		/// </summary>
		/// <param name="function"> The function </param>
		/// <param name="value2"> The second argument </param>
		/// <returns> The new matrix.</returns>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage for result.</exception>
		public Matrix ApplyFunction(DoubleFunction2Dbl2Int function, double value2)
		{
			int  index;
			int  col, row;
			double  *ptr;

			Matrix  result = new Matrix(this);
			ptr = result.a;

			for (index = 0; index < mCells; ++index)
			{
				col = index / mRows;
				row = index % mRows;
				ptr[index] = function.Invoke(ptr[index], value2, col, row);
			}
			return result;
		}

		/// <summary>
		/// Constructs a zero-filled matrix of <paramref name="rows"/> by <paramref name="cols"/>.
		/// </summary>
		/// <exception cref="InvalidSizeException">If rows or cols is less than 1.</exception>
		/// <exception cref="OutOfMemoryException">Unable to allocate storage.</exception>
		public Matrix(int rows, int cols)
		{
			if (rows < 1 || cols < 1) throw new InvalidSizeException();
			mRows = rows;
			mCols = cols;
			mCells = rows * cols;
			a = (double*)Marshal.AllocHGlobal(mCells * sizeof(double));
			if (a == null) throw new OutOfMemoryException();
			for (int i = 0; i < mCells; i++) a[i] = 0.0;
		}

		/// <summary>
		/// Constructs a copy of <paramref name="matrix"/>.
		/// </summary>
		public Matrix(Matrix matrix) : this(matrix.a, matrix.mRows, matrix.mCols)
		{
		}

		/// <summary>
		/// Constructs a matrix from a two-dimensional array, array[row, col].
		/// </summary>
		public Matrix(double[,] array) : this(array.GetLength(0), array.GetLength(1))
		{
			for (int row = 0; row < mRows; row++)
				for (int col = 0; col < mCols; col++)
					a[mRows * col + row] = array[row, col];
		}

		/// <summary>
		/// Copies rows * cols column-major values from <paramref name="data"/>; the new matrix
		/// shares no memory with it.
		/// </summary>
		internal Matrix(double* data, int rows, int cols) : this(rows, cols)
		{
			Module.cblas_dcopy(mCells, data, 1, a, 1);
		}

		/// <summary>
		/// Restores a matrix written by <see cref="GetObjectData"/>.
		/// </summary>
		protected Matrix(SerializationInfo info, StreamingContext context)
			: this(info.GetInt32("rows"), info.GetInt32("cols"))
		{
			Data = (double[])info.GetValue("data", typeof(double[]));
		}

		/// <summary>
		/// Writes the size and the column-major values.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("rows", mRows);
			info.AddValue("cols", mCols);
			info.AddValue("data", Data);
		}

		/// <summary>
		/// Gets or sets the element at <paramref name="row"/>, <paramref name="col"/>.
		/// </summary>
		/// <exception cref="IndexOutOfBoundsException">If the indices are outside the matrix.</exception>
		public double this[int row, int col]
		{
			get
			{
				if (row < 0 || row >= mRows || col < 0 || col >= mCols) throw new IndexOutOfBoundsException();
				return a[mRows * col + row];
			}
			set
			{
				if (row < 0 || row >= mRows || col < 0 || col >= mCols) throw new IndexOutOfBoundsException();
				a[mRows * col + row] = value;
			}
		}

		/// <summary>
		/// Multiplies two matrices.
		///
		/// Uses BLAS routine "dgemm".
		/// </summary>
		/// <exception cref="SizeMismatchException">If the columns of matrix1 differ from the rows of matrix2.</exception>
		public static Matrix operator *(Matrix matrix1, Matrix matrix2)
		{
			if (matrix1.mCols != matrix2.mRows) throw new SizeMismatchException();
			int m = matrix1.mRows, n = matrix2.mCols, k = matrix1.mCols;
			sbyte trans = (sbyte)'N';
			double alpha = 1.0, beta = 0.0;
			Matrix result = new Matrix(m, n);
			Module.dgemm(&trans, &trans, &m, &n, &k, &alpha, matrix1.a, &m, matrix2.a, &k, &beta, result.a, &m);
			return result;
		}

		/// <summary>
		/// Multiplies a matrix by a vector; the result is a matrix of one column.
		/// </summary>
		/// <exception cref="SizeMismatchException">If the columns of the matrix differ from the length of the vector.</exception>
		public static Matrix operator *(Matrix matrix, Vector vector)
		{
			return matrix * vector.ToMatrix();
		}

		/// <summary>
		/// Computes the norm of the matrix with LAPACK routine "dlange".
		/// </summary>
		public double Norm(NormType type)
		{
			sbyte norm = (sbyte)"M1IF"[(int)type];
			int m = mRows, n = mCols;
			double[] work = new double[mRows];
			fixed (double* w = work)
			{
				return Module.dlange(&norm, &m, &n, a, &m, w);
			}
		}

		/// <summary>
		/// Changes the size of the matrix, keeping the elements both sizes share and setting the
		/// new ones to zero.
		/// </summary>
		/// <exception cref="InvalidSizeException">If rows or cols is less than 1.</exception>
		public void Resize(int rows, int cols)
		{
			Matrix resized = new Matrix(rows, cols);
			int minRows = Math.Min(rows, mRows);
			for (int col = 0; col < Math.Min(cols, mCols); col++)
				Module.cblas_dcopy(minRows, a + mRows * col, 1, resized.a + rows * col, 1);
			Marshal.FreeHGlobal((IntPtr)a);
			a = resized.a;
			mRows = rows;
			mCols = cols;
			mCells = rows * cols;
		}

		/// <summary>
		/// Reorders whole rows so that column <paramref name="col"/> is in the given order.
		/// indices[i] is the original index of the row that now stands at i.
		/// </summary>
		/// <exception cref="IndexOutOfBoundsException">If col is outside the matrix.</exception>
		public void SortRows(int col, SortOrder order, out int[] indices)
		{
			if (col < 0 || col >= mCols) throw new IndexOutOfBoundsException();
			indices = SortedIndices(a + mRows * col, mRows, 1, order);
			Matrix source = new Matrix(this);
			for (int i = 0; i < mRows; i++)
				Module.cblas_dcopy(mCols, source.a + indices[i], mRows, a + i, mRows);
			Marshal.FreeHGlobal((IntPtr)source.a);
		}

		/// <summary>
		/// Reorders whole columns so that row <paramref name="row"/> is in the given order.
		/// indices[i] is the original index of the column that now stands at i.
		/// </summary>
		/// <exception cref="IndexOutOfBoundsException">If row is outside the matrix.</exception>
		public void SortCols(int row, SortOrder order, out int[] indices)
		{
			if (row < 0 || row >= mRows) throw new IndexOutOfBoundsException();
			indices = SortedIndices(a + row, mCols, mRows, order);
			Matrix source = new Matrix(this);
			for (int i = 0; i < mCols; i++)
				Module.cblas_dcopy(mRows, source.a + mRows * indices[i], 1, a + mRows * i, 1);
			Marshal.FreeHGlobal((IntPtr)source.a);
		}

		/// <summary>
		/// Stable ordering of the count values taken step apart from keys.
		/// </summary>
		private static int[] SortedIndices(double* keys, int count, int step, SortOrder order)
		{
			double[] values = new double[count];
			int[] indices = new int[count];
			for (int i = 0; i < count; i++)
			{
				values[i] = keys[step * i];
				indices[i] = i;
			}
			int sign = order == SortOrder.Descending ? -1 : 1;
			Array.Sort(indices, (x, y) =>
			{
				int c = sign * values[x].CompareTo(values[y]);
				return c != 0 ? c : x.CompareTo(y);
			});
			return indices;
		}
	}
}
