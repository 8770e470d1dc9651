using System;
using System.Runtime.InteropServices;

namespace Zenvatra.MatrixLibrary
{
	public partial class SVD
	{
		private int mRows, mCols, mCells;

		private int inf;

		private unsafe double* s, u, vt;

		/// <summary>
		/// Returns the matrix U of the decomposed matrix.
		/// </summary>
		public unsafe Matrix U
		{
			get
			{
				if (u == null) return null;
				// A wide matrix keeps only a rows-by-rows U. A tall or square matrix keeps
				// rows-by-cols.
				if (mRows >= mCols) return new Matrix(u, mRows, mCols);
				else return new Matrix(u, mRows, mRows);
			}
		}

		/// <summary>
		/// Returns the matrix S of the decomposed matrix.
		/// </summary>
		public unsafe Matrix S
		{
			get
			{
				int i;
				Matrix m;
				if (mRows >= mCols)
				{
					m = new Matrix(mCols, mCols);
					for (i = 0; i < mCols; i++)
						*(m.a + (mCols + 1) * i) = *(s + i);

					return m;
				}
				else
				{
					m = new Matrix(mRows, mCols);
					for (i = 0; i < mRows; i++)
						*(m.a + (mRows + 1) * i) = *(s + i);

					return m;
				}
			}
		}

		/// <summary>
		/// Returns a vector containing all singular values of the decomposed matrix.
		/// </summary>
		public unsafe Vector SingularValues
		{
			get
			{
				int count = Math.Min(mRows, mCols);
				// Copies min(rows, cols) values, so the returned vector does not share the
				// decomposition's storage.
				return new Vector(s, count, 1);
			}
		}

		/// <summary>
		/// Returns the value of singular value specified by index.
		/// </summary>
		/// <param name="index">The index of singular value.</param>
		/// <returns>The value of the specified singular value.</returns>
		[System.Runtime.CompilerServices.IndexerName("SingularValue")]
		public unsafe double this[int index]
		{
			get
			{
				int count = Math.Min(mRows, mCols);
				if (index >= 0 && index < count) return *(s + index);
				throw new IndexOutOfBoundsException();
			}
		}

		/// <summary>
		/// Returns the conjugate matrix VH of the decomposed matrix.
		/// </summary>
		public unsafe Matrix VH
		{
			get
			{
				if (vt == null) return null;
				else return new Matrix(vt, mCols, mCols);
			}
		}

		/// <summary>
		/// Returns the matrix V of the decomposed matrix.
		/// </summary>
		public unsafe Matrix V
		{
			get
			{
				if (vt == null) return null;
				else return new Matrix(vt, mCols, mCols).Transpose();
			}
		}

		/// <summary>
		/// Represents the state of the SVD result.
		/// </summary>
		public bool Succeeded
		{
			get
			{
				return inf == 0;
			}
		}

		/// <summary>
		/// <para>Computes the pseudoinverse of the matrix.</para>
		/// </summary>
		/// <returns>The pseudoinverse of the matrix.</returns>
		public unsafe Matrix PseudoInverse()
		{
			// The default cutoff is max(rows, cols) times the largest singular value times double
			// epsilon. For a 3x2 matrix with s[0] = 10, that is 3 * 10 * 2.22e-16 = 6.66e-15. s[0]
			// is treated as the largest value, so the singular values must be sorted in descending
			// order.
			double tolerance = Math.Max(mRows, mCols) * (*(s)) * 2.220446049250313e-16;
			return PseudoInverse(tolerance);
		}

		/// <summary>
		/// Computes the rank of the matrix.
		/// </summary>
		/// <returns>The rank of the matrix.</returns>
		public unsafe int Rank()
		{
			double tolerance = Math.Max(mRows, mCols) * (*(s)) * 2.220446049250313e-16;
			return Rank(tolerance);
		}

		/// <summary>
		/// Computes the rank of the matrix using singular values equal or greater than tolerance.
		/// </summary>
		/// <param name="tolerance">accuracy</param>
		/// <returns>The rank of the matrix.</returns>
		public unsafe int Rank(double tolerance)
		{
			// This scans from the smallest singular value upward and stops at the first one above
			// |tolerance|. With sorted values, the count of values above the cutoff equals r + 1.
			// If no value exceeds the cutoff, the rank is 0.
			int r;
			double t = Math.Abs(tolerance);
			r = Math.Min(mRows, mCols) - 1;

			while (r >= 0)
			{
				if (*(s + r) > t) break;
				r = r - 1;
				if (r < 0) break;
			}

			return r + 1;
		}

		/// <summary>
		/// Decomposes a copy of the matrix with LAPACK routine "dgesdd": U, S and VH.
		/// </summary>
		public SVD(Matrix matrix) : this(matrix, false)
		{
		}

		/// <summary>
		/// With <paramref name="valuesOnly"/> true only the singular values are computed (what
		/// Matrix.Rank needs), and U, V and VH are null.
		/// </summary>
		public unsafe SVD(Matrix matrix, bool valuesOnly)
		{
			mRows = matrix.mRows;
			mCols = matrix.mCols;
			mCells = matrix.mCells;
			int m = mRows, n = mCols, k = Math.Min(m, n), info, lwork = -1;
			sbyte jobz = (sbyte)(valuesOnly ? 'N' : 'A');
			double size;

			s = (double*)Marshal.AllocHGlobal(k * sizeof(double));
			if (!valuesOnly)
			{
				u = (double*)Marshal.AllocHGlobal(m * m * sizeof(double));
				vt = (double*)Marshal.AllocHGlobal(n * n * sizeof(double));
			}
			Matrix copy = new Matrix(matrix);
			int[] iwork = new int[8 * k];
			fixed (int* iw = iwork)
			{
				// The first call only asks for the best workspace size.
				Module.dgesdd(&jobz, &m, &n, copy.a, &m, s, u, &m, vt, &n, &size, &lwork, iw, &info);
				lwork = (int)size;
				fixed (double* work = new double[lwork])
				{
					Module.dgesdd(&jobz, &m, &n, copy.a, &m, s, u, &m, vt, &n, work, &lwork, iw, &info);
				}
			}
			Marshal.FreeHGlobal((IntPtr)copy.a);
			inf = info;
		}

		/// <summary>
		/// Computes the pseudoinverse V * S⁺ * Uᵀ, inverting only the singular values above
		/// |<paramref name="tolerance"/>|.
		/// </summary>
		public unsafe Matrix PseudoInverse(double tolerance)
		{
			int i;
			double t = Math.Abs(tolerance);
			Matrix u1 = U;
			Matrix sp = new Matrix(mCols, u1.Cols);
			for (i = 0; i < Math.Min(mRows, mCols); i++)
				if (*(s + i) > t) sp[i, i] = 1.0 / *(s + i);

			return V * sp * u1.Transpose();
		}
	}
}
