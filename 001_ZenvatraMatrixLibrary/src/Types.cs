namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Specifies balancing method for the Eigen-decomposition.
	/// </summary>
	public enum BalanceType
	{
		/// <summary>
		/// Balance matrix with both permutation and scaling transformations.
		/// </summary>
		Both = 3,
		/// <summary>
		/// Balance matrix with scale transformation.
		/// </summary>
		Scale = 2,
		/// <summary>
		/// Balance matrix with permutation transformation.
		/// </summary>
		Permute = 1,
		/// <summary>
		/// Do not balance matrix.
		/// </summary>
		None = 0
	}

	/// <summary>
	/// Specifies the type of matrix norm.
	/// </summary>
	public enum NormType
	{
		/// <summary>
		/// F-norm of a matrix.
		/// </summary>
		FrobeniusNorm = 3,
		/// <summary>
		/// Infinity norm of a matrix.
		/// </summary>
		InfinityNorm = 2,
		/// <summary>
		/// 1-norm of a matrix.
		/// </summary>
		OneNorm = 1,
		/// <summary>
		/// Maximum absolute value of matrix elements.
		/// </summary>
		MaxAbsValue = 0
	}

	/// <summary>
	/// Selects the scaling used by Vector.Normalize. MaximumOne divides by the entry with the
	/// largest magnitude. UnitLength scales to Euclidean length 1. ZScores centers on the mean and
	/// then divides by the standard deviation.
	/// </summary>
	public enum NormalizeMode
	{
		ZScores = 2,
		UnitLength = 1,
		MaximumOne = 0
	}

	public enum SortOrder
	{
		Descending = 1,
		Ascending = 0
	}

	/// <summary>
	/// The numeric values are part of the public contract. Do not renumber the members.
	/// </summary>
	public enum StorageOrder
	{
		ColumnMajor = 1,
		RowMajor = 0
	}


	#region delegates

	/// <summary>
	/// Callbacks for Vector.ApplyFunction. The first double is always the current element. In the
	/// shown callers, the last int is the element index.
	/// </summary>
	public delegate double DoubleFunction1Dbl(double value);
	public delegate double DoubleFunction1Dbl1Int(double value, int index);
	public delegate double DoubleFunction1Dbl2Int(double value, int index1, int index2);
	public delegate double DoubleFunction2Dbl(double value1, double value2);
	public delegate double DoubleFunction2Dbl2Int(double value1, double value2, int index1, int index2);

	public delegate complex ComplexFunction1Cmp(complex value);
	public delegate complex ComplexFunction1Cmp1Int(complex value, int index);
	public delegate complex ComplexFunction1Cmp2Int(complex value, int index1, int index2);
	public delegate complex ComplexFunction2Cmp(complex value1, complex value2);
	public delegate complex ComplexFunction2Cmp2Int(complex value1, complex value2, int index1, int index2);

	#endregion
}
