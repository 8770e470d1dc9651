using System.Runtime.InteropServices;


namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Summary description for Eigen.
	/// </summary>
	public class Eigen
	{
		/// <summary>
		/// Matrix order. The wr, wi, vl and vr buffers are all sized from it.
		/// </summary>
		int n;
		unsafe double *	a;

		/// <summary>
		/// wr and wi hold the real and imaginary parts of each eigenvalue.
		/// </summary>
		unsafe double * wr;
		unsafe double * wi;      // Results
		/// <summary>
		/// vl and vr store eigenvectors column by column, with column i starting at offset n*i.
		/// Either one may be null.
		/// </summary>
		unsafe double * vl;
		unsafe double * vr;      // Eigenvectors

		unsafe double * scale;

		/// <summary>
		/// Status code of the eigen solver. Zero means success.
		/// </summary>
		int inf;               // Info


		unsafe public CVector Eigenvalues
		{
			get 
			{
				CVector res = new CVector(n);

				for (int i = 0; i < n; i++)
				{
					res.a[i] = new complex(wr[i], wi[i]);
				}

				return res;
			}
		}

		/// <summary>
		/// Valid indices are 0 to n-1. Any other index throws.
		/// </summary>
		unsafe public complex get_Eigenvalue(int index)
		{
			// Constraints
			if (index < 0 || index >= n)
				throw new IndexOutOfBoundsException();

			return new complex(wr[index], wi[index]);
		}

		[System.Runtime.CompilerServices.IndexerName("LeftEigenvector")]
		unsafe public CVector this[int index] /// LEFTEIGENVECTORS ONLY
		{
			get
			{
				// Constraints
				if (index < 0 || index >= n)
					throw new IndexOutOfBoundsException();

				if (vl == null)
					return null;

				CVector result;
	
				double[] LeftEigenvector = new double[n];
				int c = (wi[index] < 0.0 ? index - 1 : index);   // a pair: real part in column c, imaginary in c+1
	
				for (int j = 0; j < n; j++)
					LeftEigenvector[j] = vl[c*n + j];

				result = new CVector(n);

				for (int i = 0; i < n; i++)
				{	
					if (wi[index] == 0.0) // real eigenvalue
						result.a[i] = new complex(LeftEigenvector[i], 0.0);
					else
					{ // complex eigenvalue; the partner with wi < 0 is the conjugate
						result.a[i] = new complex(LeftEigenvector[i], (c == index ? 1.0 : -1.0) * vl[(c + 1)*n + i]);
					}
				}

				return result;
			}
		}

		unsafe public CVector get_Eigenvector(int index)
		{
			// Constraints
			if (index < 0 || index >= n)
				throw new IndexOutOfBoundsException();

			if (vr == null)
				return null;

			CVector result;
	
			double[] RightEigenvector = new double[n];
			int c = (wi[index] < 0.0 ? index - 1 : index);   // a pair: real part in column c, imaginary in c+1
	
			for (int j = 0; j < n; j++)
				RightEigenvector[j] = vr[c*n + j];

			result = new CVector(n);

			for (int i = 0; i < n; i++)
			{	
				if (wi[index] == 0.0) // real eigenvalue
					result.a[i] = new complex(RightEigenvector[i], 0.0);
				else
				{ // complex eigenvalue; the partner with wi < 0 is the conjugate
					result.a[i] = new complex(RightEigenvector[i], (c == index ? 1.0 : -1.0) * vr[(c + 1)*n + i]);
				}
			}

			return result;
		}

		unsafe public CMatrix Eigenvectors
		{
			get 
			{
				if (vr == null)
					return null;

				CMatrix result = new CMatrix(n, n);

				// A complex conjugate pair takes two columns: the real part is in column i and the
				// imaginary part in column i+1. Both output columns are built here, and i++ skips
				// the partner.
				for (int i = 0; i < n; i++)
				{	
					double * RightEigenvector = vr + n * i;
					complex * column = result.a + n * i;

					if (wi[i] == 0.0) // real eigenvalue
						for (int k = 0; k < n; k++)
							column[k] = new complex(RightEigenvector[k], 0);
					else
					{ // complex eigenvalue
						for (int k = 0; k < n; k++)
						{
							column[k] = new complex(RightEigenvector[k], RightEigenvector[n + k]);
							column[n + k] = new complex(RightEigenvector[k], -RightEigenvector[n + k]);
						}
						i++;
					}
				}
				return result;
			}		
		}

		unsafe public CMatrix D
		{
			get
			{
				CMatrix result = new CMatrix(n, n);

				// Column-major diagonal offsets step by n+1. For n = 3 they are 0, 4 and 8.
				for (int index = 0; index < n; index++)
					result.a[(n + 1)*index] = new complex(wr[index], wi[index]);

				return result;
			}
		}

		unsafe public CMatrix LeftEigenvectors  /// LEFTEIGENVECTORS ONLY
		{ 
			get {
				if (vl == null)
					return null;

				CMatrix result = new CMatrix(n, n);

				for (int i = 0; i < n; i++)
				{	
					double * vector = vl + n * i;
					complex * column = result.a + n * i;

					if (wi[i] == 0.0) // real eigenvalue
						for (int k = 0; k < n; k++)
							column[k] = new complex(vector[k], 0);
					else
					{ // complex eigenvalue
						for (int k = 0; k < n; k++)
						{
							column[k] = new complex(vector[k], vector[n + k]);
							column[n + k] = new complex(vector[k], -vector[n + k]);
						}
						i++;
					}
				}

				return result;
			}
		}

		
		/// <summary>
		/// True only when the solver returned zero.
		/// </summary>
		public bool Succeded
		{
			get { return inf == 0; }
		}
			
		public int Size
		{
			get { return n; }
		}

		/// <summary>
		/// Decomposes a copy of the matrix with LAPACK routine DGEEVX, balancing with both
		/// permutation and scaling, with left and right eigenvectors.
		/// </summary>
		/// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
		public Eigen(Matrix matrix) : this(matrix, BalanceType.Both, true, true)
		{
		}

		/// <summary>
		/// Decomposes a copy of the matrix with LAPACK routine DGEEVX; the matrix is left unchanged.
		/// vl or vr stays null when its eigenvectors are not asked for.
		/// </summary>
		/// <exception cref="NotSquareMatrixException">If the matrix is not square.</exception>
		unsafe public Eigen(Matrix matrix, BalanceType balance, bool leftEigenvectors, bool rightEigenvectors)
		{
			if (matrix.mRows != matrix.mCols) throw new NotSquareMatrixException("The matrix is not square.");

			int size = n = matrix.mRows, ldvl = 1, ldvr = 1, ilo, ihi, lwork = -1, info;
			sbyte balanc = (sbyte)"NPSB"[(int)balance];      // None, Permute, Scale, Both
			sbyte jobvl = (sbyte)(leftEigenvectors ? 'V' : 'N'), jobvr = (sbyte)(rightEigenvectors ? 'V' : 'N');
			sbyte sense = (sbyte)'N';
			double abnrm, wsize;

			a = (double*)Marshal.AllocHGlobal(n * n * sizeof(double));
			wr = (double*)Marshal.AllocHGlobal(n * sizeof(double));
			wi = (double*)Marshal.AllocHGlobal(n * sizeof(double));
			scale = (double*)Marshal.AllocHGlobal(n * sizeof(double));
			if (leftEigenvectors) { vl = (double*)Marshal.AllocHGlobal(n * n * sizeof(double)); ldvl = n; }
			if (rightEigenvectors) { vr = (double*)Marshal.AllocHGlobal(n * n * sizeof(double)); ldvr = n; }
			Module.cblas_dcopy(n * n, matrix.a, 1, a, 1);

			// With sense 'N' the condition numbers rconde, rcondv and iwork are not referenced.
			fixed (double* rcond = new double[2 * n])
			{
				// The first call only asks for the best workspace size.
				Module.dgeevx(&balanc, &jobvl, &jobvr, &sense, &size, a, &size, wr, wi, vl, &ldvl, vr, &ldvr, &ilo, &ihi, scale, &abnrm, rcond, rcond + n, &wsize, &lwork, null, &info);
				lwork = (int)wsize;
				fixed (double* work = new double[lwork])
				{
					Module.dgeevx(&balanc, &jobvl, &jobvr, &sense, &size, a, &size, wr, wi, vl, &ldvl, vr, &ldvr, &ilo, &ihi, scale, &abnrm, rcond, rcond + n, work, &lwork, null, &info);
				}
			}
			inf = info;
		}
	}
}
