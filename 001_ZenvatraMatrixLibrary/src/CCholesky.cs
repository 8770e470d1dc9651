using System.Runtime.InteropServices;

namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Holds the result of a Cholesky factorization: the order n, the status code inf, and the
	/// factored entries in a.
	/// </summary>
	public class CCholesky
	{
		/// <summary>
		/// Order of the square matrix; the factor is n by n.
		/// </summary>
		private int n;
		/// <summary>
		/// Status code from the factorization. Zero means it succeeded; any other value makes L
		/// return null and Succeeded return false.
		/// </summary>
		private int inf;
		/// <summary>
		/// Native n*n buffer of complex entries that the factorization writes into. L reads it as
		/// column-major with leading dimension n.
		/// </summary>
		private unsafe complex* a;

		/// <summary>
		/// Returns a fresh n by n matrix holding the lower-triangular factor, or null when the
		/// factorization did not succeed. The returned matrix does not share storage with this
		/// buffer.
		/// </summary>
		public unsafe CMatrix L
		{
			get
			{
				// Any nonzero status means the entries in a are not a usable factor, so no matrix
				// is built.
				if (inf == 0)
				{
					int t, i;
					// Only the lower triangle and the diagonal of Z are written below. Entries
					// above the diagonal keep whatever the CMatrix constructor puts there.
					CMatrix Z = new CMatrix(n, n);
					t = 0;
					// Guards the do-while loops, which would otherwise run once even when n is 0.
					// With n = 0 an empty 0 by 0 matrix is returned.
					if (0 < n)
					{
						// The outer loop walks t over rows 0 to n-1.
						do
						{
							i = 0;
							// Always true because t starts at 0. It mirrors the n guard so the
							// inner do-while runs at least once with i = 0.
							if (0 <= t)
							{
								// The inner loop walks i over columns 0 to t, so only entries on
								// or below the diagonal are copied.
								do
								{
									// In column-major order with leading dimension n, index n*i +
									// t is row t, column i. For example, with n = 3, t = 2 and i =
									// 1 the index is 5, which is entry (2,1) of the lower
									// triangle.
									Z.a[n * i + t] = a[n * i + t];
									i = i + 1;
								}
								while (i <= t);
							}
							t = t + 1;
						}
						while (t < n);
					}
					// The caller owns Z. Changing it does not touch the buffer a.
					return Z;
				}
				return null;
			}
		}

		/// <summary>
		/// Order of the factored matrix, reported even when the factorization failed.
		/// </summary>
		public unsafe int Size
		{
			get
			{
				return n;
			}
		}

		/// <summary>
		/// True exactly when the status code is zero, which is the same condition under which L
		/// returns a matrix.
		/// </summary>
		public unsafe bool Succeeded
		{
			get
			{
				return inf == 0;
			}
		}

		/// <summary>
		/// Factors a copy of the matrix with LAPACK routine ZPOTRF, reading its lower triangle; the
		/// matrix is left unchanged.
		/// </summary>
		/// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
		public unsafe CCholesky(CMatrix matrix)
		{
			if (matrix.mRows != matrix.mCols)
			{
				throw new NotSquareMatrixException("The matrix is not square.");
			}
			int size, info;
			sbyte uplo = (sbyte)'L';
			this.n = size = matrix.mRows;
			this.a = (complex*)Marshal.AllocHGlobal(size * size * sizeof(complex));
			Module.cblas_zcopy(size * size, matrix.a, 1, this.a, 1);
			Module.zpotrf(&uplo, &size, (_MKL_Complex16*)this.a, &size, &info);
			this.inf = info;
		}
	}
}
