using System;

namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// The QR decomposition.
	/// </summary>
	unsafe public class QR
	{
		private int  mRows, mCols, mCells;

		/// <summary>
		/// tau and jpvt are native buffers; jpvt holds LAPACK-style one-based column indices.
		/// </summary>
		private double  *a, tau;
		private int  *jpvt;

		/// <value> The rows.</value>
		public int Rows
		{
			get
			{
				return mRows;
			}
		}

		/// <value> The columns.</value>
		public int Cols
		{
			get
			{
				return mCols;
			}
		}

		/// <value> The R matrix.</value>
		public Matrix R
		{
			get
			{
				int  row, col;
				int  k;
				int  count;

				// R is k x mCols with k = min(rows, cols), upper trapezoidal.
				k = Math.Min(mRows, mCols);
				Matrix  result = new Matrix(k, mCols);

				for (col = 0; col < mCols; ++col)
				{
					// Copies only entries on or above the diagonal, where the factor R is stored.
					// Entries below the diagonal are left at zero.
					count = Math.Min(col + 1, k);
					for (row = 0; row < count; ++row)
					{
						result.a[k*col + row] = a[mRows*col + row];
					}
				}

				return result;
			}
		}

		/// <value> The permutation matrix.</value>
		public Matrix P
		{
			get
			{
				int  k;

				Matrix  result = new Matrix(mCols, mCols);
				for (k = 0; k < mCols; ++k)
				{
					// Subtracting 1 converts the one-based pivot into a zero-based row index.
					// Column k of P has its single 1 at the original column that was moved to
					// position k.
					result[jpvt[k] - 1, k] = 1.0;
				}
				return result;
			}
		}

		/// <value> A copy of the permutation array.</value>
		public int[] Pivots
		{
			get
			{
				int  index;

				int[]  resultArray = new int[mCols];

				for (index = 0; index < mCols; ++index)
				{
					// Returned pivots are zero-based, unlike the stored array.
					resultArray[index] = jpvt[index] - 1;
				}

				return resultArray;
			}
		}

		/// <summary>
		/// Factors a copy of the matrix with LAPACK routine DGEQP3, every column free to pivot;
		/// the matrix is left unchanged.
		/// </summary>
		public QR(Matrix matrix)
		{
			int  m, n, info, lwork = -1;
			double  size;

			mRows = m = matrix.mRows;
			mCols = n = matrix.mCols;
			mCells = matrix.mCells;

			a = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(mCells * sizeof(double));
			tau = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(Math.Min(m, n) * sizeof(double));
			jpvt = (int*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * sizeof(int));
			Module.cblas_dcopy(mCells, matrix.a, 1, a, 1);
			for (int k = 0; k < n; ++k)
				jpvt[k] = 0;

			// The first call only asks for the best workspace size.
			Module.dgeqp3(&m, &n, a, &m, jpvt, tau, &size, &lwork, &info);
			lwork = (int)size;
			fixed (double* work = new double[lwork])
			{
				Module.dgeqp3(&m, &n, a, &m, jpvt, tau, work, &lwork, &info);
			}
		}
	}
}
