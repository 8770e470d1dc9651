namespace Zenvatra.MatrixLibrary
{
	public class SymEigen
	{
		private int n;
		private unsafe double *a;
		private unsafe double *w;
		private int inf;

		/// <summary>
		/// Returns the Eigenvalue of the specified index.
		/// </summary>
		public unsafe double get_Eigenvalue(int index)
		{
			if (index >= 0 && index < n) return *(w + index);
			throw new IndexOutOfBoundsException();
		}

		/// <summary>
		/// Returns a Vector that contain all Eigenvalues.
		/// </summary>
		public unsafe Vector Eigenvalues
		{
			get
			{
				return new Vector(w, n, 1);
			}
		}

		/// <summary>
		/// Returns a Matrix containing the Eigenvectors as columns.
		/// </summary>
		public unsafe Matrix Eigenvectors
		{
			get
			{
				if (a == null) return null;
				else return new Matrix(a, n, n);
			}
		}


		/// <summary>
		/// Gets the Eigenvector of the specified index.
		/// </summary>
		[System.Runtime.CompilerServices.IndexerName("Eigenvector")]
		public unsafe Vector this[int index]
		{
			get
			{
				if (index >= 0 && index < n)
				{
					if (a == null) return null;
					// Eigenvectors are stored as consecutive columns of n doubles each. Column k
					// starts at offset n * k and is copied into the returned vector.
					return new Vector(a + n * index, n, 1);
				}
				throw new IndexOutOfBoundsException();
			}
		}

		/// <summary>
		/// Returns true if the Eigen-decomposition was successful.
		/// </summary>
		public bool Succeded
		{
			get { return inf == 0; }
		}

		/// <summary>
		/// Return the diagonal matrix that contain the Eigenvalues.
		/// </summary>
		public unsafe Matrix D
		{
			get
			{
				int i;
				Matrix m = new Matrix(n, n);
				for (i = 0; i < n; i++)
					*(m.a + (n + 1) * i) = *(w + i);

				return m;
			}
		}

		public int Size
		{
			get
			{
				return n;
			}
		}


		/// <summary>
		/// Decomposes a copy of the symmetric matrix with LAPACK routine "dsyev", reading its lower
		/// triangle; afterwards a holds the eigenvectors. The matrix is left unchanged.
		/// </summary>
		/// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
		public unsafe SymEigen(Matrix matrix)
		{
			if (matrix.mRows != matrix.mCols) throw new NotSquareMatrixException("The matrix is not square.");
			int size = n = matrix.mRows, info, lwork = -1;
			sbyte jobz = (sbyte)'V', uplo = (sbyte)'L';
			double wsize;

			a = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * n * sizeof(double));
			w = (double*)System.Runtime.InteropServices.Marshal.AllocHGlobal(n * sizeof(double));
			Module.cblas_dcopy(n * n, matrix.a, 1, a, 1);

			// The first call only asks for the best workspace size.
			Module.dsyev(&jobz, &uplo, &size, a, &size, w, &wsize, &lwork, &info);
			lwork = (int)wsize;
			fixed (double* work = new double[lwork])
			{
				Module.dsyev(&jobz, &uplo, &size, a, &size, w, work, &lwork, &info);
			}
			inf = info;
		}
	}
}
