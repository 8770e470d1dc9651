using System.Runtime.Serialization.Formatters.Binary;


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

			complex res = new complex(wr[index], wi[index]);
                
			return res;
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
	
				for (int j = 0; j < n; j++)
					LeftEigenvector[j] = vl[index*n + j];

				result = new CVector(n);

				for (int i = 0, j = 1; i < n; i++, j++)
				{	
					if (wi[i] == 0.0) // real eigenvalue
						result.a[i] = new complex(LeftEigenvector[i], 0.0);
					else
					{ // complex eigenvalue
						result.a[i] = new complex(LeftEigenvector[i], LeftEigenvector[i + 1]);
						result.a[j] = new complex(LeftEigenvector[i], -LeftEigenvector[i + 1]);
						i++;
						j++;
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
	
			for (int j = 0; j < n; j++)
				RightEigenvector[j] = vr[index*n + j];

			result = new CVector(n);

			for (int i = 0, j = 1; i < n; i++, j++)
			{	
				if (wi[i] == 0.0) // real eigenvalue
					result.a[i] = new complex(RightEigenvector[i], 0.0);
				else
				{ // complex eigenvalue
					result.a[i] = new complex(RightEigenvector[i], RightEigenvector[i + 1]);
					result.a[j] = new complex(RightEigenvector[i], -RightEigenvector[i + 1]);
					i++;
					j++;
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
				CMatrix mymatrix = new CMatrix(n, n);

				// Column-major diagonal offsets step by n+1. For n = 3 they are 0, 4 and 8.
				for (int index = 0; index < n; index++)
					mymatrix.a[(n + 1)*index] = new complex(wr[index], wi[index]);

				return mymatrix;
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
						for (int k = 0; k < n; k += 2)
						{
							column[k] = new complex(vector[k], vector[k + 1]);
							column[k + 1] = new complex(vector[k], -vector[k + 1]);
						}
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

	}
}
