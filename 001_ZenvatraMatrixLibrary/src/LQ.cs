
namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Summary description for LQ.
	/// </summary>
	public class LQ
	{
		/// <summary>
		/// Factored matrix in column-major order with leading dimension mRows.
		/// </summary>
		unsafe double* a;             // A in LQ factorization
		unsafe double* tau;           // Additional information on the factorizaton
	
		int mRows;
		int mCols;
		int mCells;

		public int Rows
		{
			get 
			{
				return mRows;
			}
		}

		public int Cols
		{
			get 
			{
				return mCols;
			}
		}

		unsafe public Matrix L
		{
			get 
			{	
				Matrix result;
				int j, maxpivot;

				// The number of diagonal entries is min(mRows, mCols).
				maxpivot = ( mRows <= mCols ? mRows : mCols );

				// result is the empty matrix of specified size.
				result = new Matrix(mRows, maxpivot);

				// Copies the lower trapezoid. Row j runs from i down, and entries above the
				// diagonal stay zero.
				for ( int i = 0; i < maxpivot; i++ )
				{
					j = i;
					while ( j < mRows )
					{
						// get elements on or under the diagonal
						result.a[ mRows * i + j] = a[mRows * i + j];
	
						j += 1;
					}
				}

				return result;
			}
		}

		/// <summary>
		/// Factors a copy of the matrix with LAPACK routine DGELQF; the matrix is left unchanged.
		/// </summary>
		unsafe public LQ(Matrix matrix)
		{
			int m, n, info, lwork = -1;
			double size;

			mRows = m = matrix.mRows;
			mCols = n = matrix.mCols;
			mCells = matrix.mCells;

			a = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(mCells * sizeof(double));
			tau = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(( m <= n ? m : n ) * sizeof(double));
			Module.cblas_dcopy(mCells, matrix.a, 1, a, 1);

			// The first call only asks for the best workspace size.
			Module.dgelqf(&m, &n, a, &m, tau, &size, &lwork, &info);
			lwork = (int)size;
			fixed (double* work = new double[lwork])
			{
				Module.dgelqf(&m, &n, a, &m, tau, work, &lwork, &info);
			}
		}
	}
}
