
namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Summary description for LU.
	/// </summary>
	public class LU
	{
		unsafe double*   a;         // A is the matrix to be factored
		unsafe int *     ipiv;      // Pivot indices
	
		int mRows;
		int mCols;
	    int mCells;


		/// <summary>
		/// Number of pivots, which is min(mRows, mCols).
		/// </summary>
		int        np;     // min(n, m)
		int       inf;         // Info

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

		/// <summary>
		/// L has a unit diagonal that is not stored in a, so the 1.0 entries are written
		/// explicitly. Only the entries below the diagonal are copied.
		/// </summary>
		unsafe public Matrix L
		{
			get 
			{	
				Matrix result;
				
				int i, j, index;

				result = new Matrix(mRows, np);

				for ( i = 0; i < np; i++ )
				{
					result.a[i * (mRows + 1)] = 1.0;  // the diagonal elements are always 1.0
					j = i+1;
					
					while ( j < mRows )
					{
						// go deeper column-wise
						index = mRows*i + j;
						result.a[index] = a[index];

						j +=1;
					}
				}
				return result;
			}
		}

		unsafe public Matrix U
		{
			get 
			{
				
				Matrix result;
				
				int 	i, j;
				double*	columnA;

				// U is np by mCols with leading dimension np. Entries above row np or below the
				// diagonal stay zero.
				result = new Matrix(np, mCols);

				for ( i = 0; i < mCols; i++ )
				{
					// go deeper into the shortest dimension.
					// the upper triangular matrix of A is to be copied.
					j = 0;

					while ( j <= i )
					{
						// In wide matrices, columns past np still have only np stored rows.
						if ( j >= np ) break;
						// in the actual "i"-column of the result, align first i-Elements
						// of the A matrix in the same rows in the 
						// "result" matrix to build its upper triangular matrix
						columnA = &a[ mRows * i ];                                   // column "i" is an address offset
						result.a[ np * i + j ] = columnA[ j ];    // the j-element in column i of the result is the same of A
						
						j += 1;							// next element of the same row of A and the result
					}
				}
				return result;
			}
		}
	
		/// <summary>
		/// Column i has its 1 in row Pivots[i].
		/// </summary>
		unsafe public Matrix P
		{
			get
			{
				Matrix permutationmatrix;

				int[] ipivarray = Pivots;

				permutationmatrix = new Matrix(mRows, mRows);                        // the matrix is square and is not an n-by-n null matrix

				for ( int i = 0; i < mRows; i++ )
				{
					permutationmatrix.a[ipivarray[i] + mRows * i] = 1.0;
				}

				return permutationmatrix;
				
			}
		}

		/// <summary>
		/// The pivots are one-based. Each one swaps row i with row ipiv[i]-1, applied in order to
		/// the identity ordering. For example, with mRows = 3 and ipiv = {3,3,3}, the order goes
		/// [0,1,2], then [2,1,0], then [2,0,1], and the last step swaps nothing.
		/// </summary>
		unsafe public int[] Pivots
	
			// It builds an ordered array of numbers from 0 to (mRows-1) then transpose rows
			// according with every ipiv every interperted number as integer not as pointer..
		{
			get 
			{
					int i, j;

					int[] ipivarray = new int[mRows];

					for ( i = 0; i < mRows; i++ )
						ipivarray[i] = i;                                       // an array containing numbers ordered from 0 to (mRows-1)
					
					for ( i = 0; i < np; i++ )
					{
						j = ipiv[i] - 1;                            // Wherever the index equals 1 just continue

						if ( j != i ) 
						{                                         // else transpose rows in the array according to row's indexes 
							int temp = ipivarray[i];
							ipivarray[i] = ipivarray[j];
							ipivarray[j] = temp;   // arranged in an ipiv-index order
						}
					}
					
					return ipivarray;                             // Return the resulting array's pointer
			}
		}

		/// <summary>
		/// Any nonzero status code is reported as singular.
		/// </summary>
		public bool IsSingular
		{
			get
			{
				return inf != 0;
			}
		}


		/// <summary>
		/// Factors a copy of the matrix with LAPACK routine DGETRF; the matrix is left unchanged.
		/// </summary>
		unsafe public LU(Matrix matrix)
		{
			int m, n, info;

			mRows = m = matrix.mRows;
			mCols = n = matrix.mCols;
			mCells = matrix.mCells;
			np = ( mRows <= mCols ? mRows : mCols );

			a = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(mCells * sizeof(double));
			ipiv = (int*)System.Runtime.InteropServices.Marshal.AllocHGlobal(np * sizeof(int));
			Module.cblas_dcopy(mCells, matrix.a, 1, a, 1);

			Module.DGETRF(&m, &n, a, &m, ipiv, &info);
			inf = info;
		}

		/// <summary>
		/// The inverse of the factored matrix, with LAPACK routine DGETRI.
		/// </summary>
		/// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
		/// <exception cref="SingularMatrixException">If the matrix is singular.</exception>
		unsafe public Matrix Inverse()
		{
			if ( mRows != mCols ) throw new NotSquareMatrixException("The matrix is not square.");
			if ( inf != 0 ) throw new SingularMatrixException();

			Matrix result = new Matrix(a, mRows, mCols);
			int n = mRows, lwork = -1, info;
			double size;

			// The first call only asks for the best workspace size.
			Module.DGETRI(&n, result.a, &n, ipiv, &size, &lwork, &info);
			lwork = (int)size;
			fixed (double* work = new double[lwork])
			{
				Module.DGETRI(&n, result.a, &n, ipiv, work, &lwork, &info);
			}
			return result;
		}

		/// <summary>
		/// The product of U's diagonal, its sign changed once for every row swap.
		/// </summary>
		/// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
		unsafe public double Determinant()
		{
			if ( mRows != mCols ) throw new NotSquareMatrixException("The matrix is not square.");

			double det = 1.0;
			for ( int i = 0; i < np; i++ )
			{
				det *= a[i * (mRows + 1)];
				if ( ipiv[i] != i + 1 ) det = -det;
			}
			return det;
		}
	}
}
