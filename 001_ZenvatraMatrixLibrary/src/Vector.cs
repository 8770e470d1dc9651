using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Represents a vector, a one-dimensional matrix.
	/// </summary>
	[Serializable]
	public partial class Vector : ICloneable, ISerializable
	{

		internal unsafe double* a;		
		internal int mCells;

		/// <summary>
		/// Constructs a Vector object with the specified contents from an array of doubles.
		/// </summary>
		/// <param name="array">The values for the new vector.</param>
		/// <exception cref="InvalidSizeException">If the length of the vector is greater than <see cref="MatrixLibrary.Licensing.MaxSize" />.</exception>
		/// <exception cref="OutOfMemoryException">If the memory required for the creation of a vector object was not available. Indicates an internal error.</exception>
		public unsafe Vector(double[] array)
		{
			mCells = array.Length;
			if (mCells > Licensing.MaxSize) throw new InvalidSizeException();

			// The buffer lives in unmanaged memory from AllocHGlobal, so the garbage collector
			// never moves it, and raw pointer access elsewhere relies on that. An empty array
			// gives zero cells and skips the size check that rejects sizes below 1.
			a = (double*)Marshal.AllocHGlobal(mCells * sizeof(double));

			if (a == null) throw new OutOfMemoryException();

			int i;
			for (i = 0; i < mCells; i++) a[i] = array[i];

		}

		/// <summary>
		/// Constructs a new Vector of <paramref name="size"/> elements and initial <paramref name="value"/>.
		/// </summary>
		/// <param name="size">The size of the vector.</param>
		/// <param name="value">The initial value of all vector elements.</param>
		/// <exception cref="InvalidSizeException">If <paramref name="size"/> is less than 1 or greater than <see cref="MatrixLibrary.Licensing.MaxSize" />.</exception>
		/// <exception cref="OutOfMemoryException">If the memory required for the creation of a vector object was not available. Indicates an internal error.</exception>
		public unsafe Vector(int size, double value)
		{
			if (size < 1 || size > Licensing.MaxSize) throw new InvalidSizeException();
			mCells = size;

			a = (double*)Marshal.AllocHGlobal(mCells * sizeof(double));
			if (a == null) throw new OutOfMemoryException();

			int i;
			for (i = 0; i < mCells; i++) a[i] = value;
		}

		/// <summary>
		/// Constructs a Vector object of three elements, all set to zero.
		/// </summary>
		public unsafe Vector()
		{
			// The three-element default is the only constructor here that does not check whether
			// the allocation returned null.
			mCells = 3;
			a = (double*)Marshal.AllocHGlobal(mCells * sizeof(double));
			a[0] = a[1]  = a[2] = 0.0;
		}

		/// <summary>
		/// This does not copy: the new Vector takes over newa as its buffer. The caller must pass
		/// memory that is not shared with another live object.
		/// </summary>
		internal unsafe Vector(double *newa, int size)
		{
			mCells = size;
			a = newa;
		}

		/// <summary>
		/// This copies size values taken every step doubles apart from newa into a new contiguous
		/// buffer. With step = n, it gathers one row out of column-major storage.
		/// </summary>
		internal unsafe Vector(double* newa, int size, int step)
		{
			mCells = size;
			a = (double*)Marshal.AllocHGlobal(mCells * sizeof(double));
			// The copy is written with unit stride, so the stored data is always dense whatever
			// step the source used.
			Module.cblas_dcopy(mCells, newa, step, a, 1);
		}


		/// <summary>
		/// The setter copies mCells values from the array. The array must hold at least that many
		/// values, and any extra values are ignored.
		/// </summary>
		public unsafe double[] Data
		{
			set
			{
				int i;
				for (i = 0; i < mCells; i++) a[i] = value[i];
			}
			get
			{
				int i;
				double[] result = new double[mCells];
				for (i = 0; i < mCells; i++)
					result[i] = a[i];
				return result;

			}
		}


		/// <summary>
		/// Gets or sets the number of elements of the vector.
		/// </summary>
		/// <exception cref="MatrixLibrary.InvalidSizeException">When the new size is less than 1 or greater than <see cref="MatrixLibrary.Licensing.MaxSize" />.</exception>
		/// <exception cref="MatrixLibrary.OperationFailedException">When the operation failed due to internal error.</exception>
		/// <exception cref="OutOfMemoryException">When reallocation of memory was not possible.</exception>
		public int Length
		{
			set
			{
				// Setting the length to its current value skips Resize, so nothing is reallocated.
				if (value != mCells) Resize(value);
			}
			get
			{
				return mCells;
			}
		}


		public static unsafe Vector operator +(double scalar, Vector vector)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				// dif is the fixed byte distance from the result buffer to the source, so one
				// pointer walks both. For example, a source at 0x1000 and a result at 0x3000 give
				// dif = -0x2000, and v1 + dif reads the matching source cell.
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					// The do-while runs its body before testing, so size must be positive. The
					// size > 0 guard above keeps a zero count from wrapping the unsigned counter
					// and running about four billion times.
					uint cnt = (uint)size;
					do
					{
						*v1 = *(double*)((byte*)v1 + dif) + scalar;
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator +(Vector vector, double scalar)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = *(double*)((byte*)v1 + dif) + scalar;
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator -(double scalar, Vector vector)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = scalar - (*(double*)((byte*)v1 + dif));
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator -(Vector vector, double scalar)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = (*(double*)((byte*)v1 + dif)) - scalar;
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator *(double scalar, Vector vector)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = (*(double*)((byte*)v1 + dif)) * scalar;
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator *(Vector vector, double scalar)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = (*(double*)((byte*)v1 + dif)) * scalar;
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator /(double scalar, Vector vector)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = scalar / (*(double*)((byte*)v1 + dif));
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		public static unsafe Vector operator /(Vector vector, double scalar)
		{
			int size = vector.mCells;
			double* v = vector.a;

			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));

			if (size > 0)
			{
				double* v1 = na;
				long dif = (byte*)v - (byte*)na;

				unchecked
				{
					uint cnt = (uint)size;
					do
					{
						*v1 = (*(double*)((byte*)v1 + dif)) / scalar;
						v1++;
						--cnt;
					} while (cnt > 0);
				}
			}

			return new Vector(na, size);
		}

		/// <summary>
		/// The matrix is built from the vector's buffer pointer. The result is a column matrix with
		/// mCells rows and 1 column.
		/// </summary>
		public static unsafe implicit operator Matrix(Vector vector)
		{
			return new Matrix(vector.a, vector.mCells, 1);
		}

		/// <summary>
		/// Converts a Zenvatra.MatrixLibrary.Vector to a double[].
		/// </summary>
		/// <param name="vector">Vector object.</param>
		/// <returns>A double array that represents the vector.</returns>
		public static implicit operator double[](Vector vector)
		{
			return vector.ToArray();
		}

		/// <summary>
		/// Converts a double[] to a Zenvatra.MatrixLibrary.Vector.
		/// </summary>
		/// <param name="array">Array containing values.</param>
		/// <returns>A Vector that represents the specified array.</returns>
		/// <exception cref="InvalidSizeException">If <paramref name="array"/> length is greater that <see cref="MatrixLibrary.Licensing.MaxSize" />.</exception>
		/// <exception cref="OutOfMemoryException">If the memory allocation failed.</exception>
		public static implicit operator Vector(double[] array)
		{
			return new Vector(array);
		}


		/// <summary>
		/// Equality compares the elements exactly. Two nulls are equal and exactly one null is unequal.
		/// Vectors of different lengths are never equal, and a NaN element makes two vectors unequal
		/// even to themselves.
		/// </summary>
		public static unsafe bool operator ==(Vector vector1, Vector vector2)
		{
			if ((object)vector1 == null || (object)vector2 == null) return (object)vector1 == (object)vector2;
			if (vector1.mCells != vector2.mCells) return false;

			double* v1, v2;
			int i, cells;
			v1 = vector1.a;
			v2 = vector2.a;
			cells = vector1.mCells;
			for (i = 0; i < cells; i++)
			{
				if (v1[i] != v2[i]) return false;
			}
			return true;
		}


		/// <summary>
		/// Adds a scalar to all vector elements and returns the
		/// result in a new vector.
		/// </summary>
		/// <param name="scalar">Scalar value to be added to all vector elements.</param>
		/// <param name="vector">Vector object.</param>
		/// <returns><paramref name="vector"/> + <paramref name="scalar"/></returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		public static Vector Add(Vector vector, double scalar)
		{
			return vector + scalar;
		}

		/// <summary>
		/// Adds vectors.
		/// </summary>
		/// <remarks>
		/// Vectors must have the same type, size and storage order.
		/// </remarks>
		/// <param name="vector1">The first vector to add.</param>
		/// <param name="vector2">The second vector to add</param>
		/// <returns>The result of the addition as a new vector object.</returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		/// <exception cref="MatrixLibrary.SizeMismatchException">If the two matrices have different sizes.</exception>
		public static Vector Add(Vector vector1, Vector vector2)
		{
			return vector1 + vector2;
		}

		/// <summary>
		/// Subtracts all vector elements from a scalar and returns the
		/// result in a new vector.
		/// </summary>
		/// <param name="scalar">Scalar value to subtracted from all vector elements.</param>
		/// <param name="vector">Vector object.</param>
		/// <returns><paramref name="scalar"/> - <paramref name="vector"/></returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		public static Vector Subtract(double scalar, Vector vector)
		{
			return scalar - vector;
		}

		/// <summary>
		/// Subtracts a scalar from all vector elements and returns the
		/// result in a new vector.
		/// </summary>
		/// <param name="vector">Vector object.</param>
		/// <param name="scalar">Scalar value to be subtracted from all vector elements.</param>
		/// <returns><paramref name="vector"/> - <paramref name="scalar"/></returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		public static Vector Subtract(Vector vector, double scalar)
		{
			return vector - scalar;
		}

		/// <summary>
		/// Subtracts vectors.
		/// </summary>
		/// <remarks>
		/// Vectors must have the same type, size and storage order.
		/// </remarks>
		/// <param name="vector1">The first vector.</param>
		/// <param name="vector2">The second vector.</param>
		/// <returns>The result of the substraction as a new vector object.</returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		/// <exception cref="MatrixLibrary.SizeMismatchException">If the two matrices have different sizes.</exception>
		public static Vector Subtract(Vector vector1, Vector vector2)
		{
			return vector1 - vector2;
		}

		/// <summary>
		/// Multiplies all vector elements by a scalar and returns the
		/// result in a new vector.
		/// </summary>
		/// <param name="vector">Vector object.</param>
		/// <param name="scalar">Scalar value.</param>
		/// <returns><paramref name="vector" /> * <paramref name="scalar"/></returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		public static Vector Multiply(Vector vector, double scalar)
		{
			return vector * scalar;
		}

		/// <summary>
		/// Multiplies vectors.
		/// </summary>
		/// <remarks>
		/// Vectors must have the same type, size and storage order.
		/// </remarks>
		/// <param name="vector1">The first vector.</param>
		/// <param name="vector2">The second vector.</param>
		/// <returns>The result of the multiplication as a new vector object.</returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		/// <exception cref="MatrixLibrary.SizeMismatchException">If the two matrices have different sizes.</exception>
		public static Vector Multiply(Vector vector1, Vector vector2)
		{
			return vector1 * vector2;
		}

		/// <summary>
		/// Divides a scalar by all vector elements and returns the
		/// result in a new vector.
		/// </summary>
		/// <param name="vector">Vector object.</param>
		/// <param name="scalar">Scalar value.</param>
		/// <returns><paramref name="scalar" />/<paramref name="vector" /></returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		public static Vector Divide(double scalar, Vector vector)
		{
			return scalar / vector;
		}

		/// <summary>
		/// Divides all vector elements by a <paramref name="scalar"/> and returns the
		/// result in a new vector.
		/// </summary>
		/// <param name="vector">Vector object.</param>
		/// <param name="scalar">Scalar value.</param>
		/// <returns><paramref name="vector" />/<paramref name="scalar" /></returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		public static Vector Divide(Vector vector, double scalar)
		{
			return vector / scalar;
		}

		/// <summary>
		/// Divides vectors.
		/// </summary>
		/// <param name="vector1">The first vector.</param>
		/// <param name="vector2">The second vector.</param>
		/// <returns>The result of the division as a new vector object.</returns>
		/// <exception cref="OutOfMemoryException">Memory allocation failed.</exception>
		/// <exception cref="MatrixLibrary.SizeMismatchException">If the two matrices have different sizes.</exception>
		public static Vector Divide(Vector vector1, Vector vector2)
		{
			return vector1 / vector2;
		}


		/// <summary>
		/// Computes the dot product of the vector with another.
		/// </summary>
		/// <param name="vector">The other vector.</param>
		/// <returns>The dot product of the two vectors.</returns>
		/// <exception cref="SizeMismatchException">If the vectors have different sizes.</exception>
		public double DotProduct(Vector vector)
		{
			return DotProduct(this, vector);
		}

		/// <summary>
		/// Computes the euclidean (L2) norm of the vector.
		/// </summary>
		/// <returns>The euclidean norm of the vector.</returns>
		public unsafe double Norm()
		{
			return Module.cblas_dnrm2(mCells, a, 1);
		}

		/// <summary>
		/// Computes the absolute sum of the absolute values of the vector coefficients.
		/// </summary>
		/// <returns>The absolute sum of the absolute values of the vector coefficients.</returns>
		public unsafe double AbsSum()
		{
			return Module.cblas_dasum(mCells, a, 1);
		}

		/// <summary>
		/// Returns the sum of all vector elements.
		/// </summary>
		/// <returns>The sum of all vector elements.</returns>
		public unsafe double Sum()
		{
			int cnt;
			double sum;
			sum = 0.0;
			for (cnt = 0; cnt < mCells; cnt++)
				sum = a[cnt] + sum;
			return sum;
		}


		/// <summary>
		/// Converts the Vector to a double[].
		/// </summary>
		/// <returns>A double[] that represents the vector.</returns>
		public unsafe double[] ToArray()
		{
			int i;
			double[] result = new double[mCells];
			for (i = 0; i < mCells; i++)
				result[i] = a[i];
			return result;
		}

		/// <summary>
		/// Converts the Vector into 1-column Matrix.
		/// </summary>
		/// <returns>The Matrix that corresponds to the vector.</returns>
		public unsafe Matrix ToMatrix()
		{
			return new Matrix(a, mCells, 1);
		}

		/// <summary>
		/// Normalize value of vector.
		/// </summary>
		/// <param name="mode">normalization mode.</param>
		public unsafe void Normalize(NormalizeMode mode)
		{
			int i;
			double m, s;
			switch (mode)
			{
				case NormalizeMode.MaximumOne:
					// cblas_idamax returns the zero-based index of the element with the largest
					// absolute value. The vector is then divided by that element with its sign, so
					// [-4, 2] becomes [1, -0.5].
					m = *(a + Module.cblas_idamax(mCells, a, 1));
					// An all-zero vector is left as it is rather than divided by zero.
					if (m != 0.0)
						Module.cblas_dscal(mCells, 1.0 / m, a, 1);
					break;
				case NormalizeMode.UnitLength:
					// This takes the squared length as the dot product of the vector with itself.
					// For [3, 4] that gives 25, and scaling by 1/5 gives [0.6, 0.8].
					m = Module.cblas_ddot(mCells, a, 1, a, 1);
					if (m != 0.0)
					{
						m = 1.0 / Math.Sqrt(m);
						Module.cblas_dscal(mCells, m, a, 1);
					}
					break;
				// Subtracts the mean and then divides by the population standard deviation,
				// sqrt(sum of squares / n), as Matrix.NormalizeCols does. For [1, 3], the mean is 2,
				// giving [-1, 1], whose standard deviation is 1, so the result is [-1, 1].
				case NormalizeMode.ZScores:
					s = 0.0;
					for (i = 0; i < mCells; i++) s = a[i] + s;
					m = s / mCells;

					for (i = 0; i < mCells; i++)
						a[i] = a[i] - m;

					s = 0.0;
					for (i = 0; i < mCells; i++)
					{
						s += a[i] * a[i];
					}

					// A constant vector centers to all zeros and is left unscaled.
					if (s != 0.0)
					{
						s = 1.0 / Math.Sqrt(s / mCells);
						Module.cblas_dscal(mCells, s, a, 1);
					}

					break;
			}
		}

		/// <summary>
		/// Creates a copy of the vector.
		/// </summary>
		/// <returns>A copy of the vector.</returns>
		/// <exception cref="OutOfMemoryException">If memory allocation of the new copy failed.</exception>
		public virtual unsafe object Clone()
		{
			// The stride-1 internal constructor allocates a new buffer, so the clone shares no
			// memory with this vector.
			return new Vector(this.a, this.mCells, 1);
		}

		/// <summary>
		/// Each callback gets the current element, the two extra arguments and the element index.
		/// It writes into a copy, so this vector is unchanged.
		/// </summary>
		public unsafe Vector ApplyFunction(DoubleFunction2Dbl2Int function, double value1, int value2)
		{
			int i;
			double* p;
			Vector result = new Vector(this);
			p = result.a;

			for (i = 0; i < mCells; i++)
				p[i] = function(p[i], value1, value2, i);

			return result;
		}

		public unsafe Vector ApplyFunction(DoubleFunction1Dbl2Int function, int value)
		{
			int i;
			double* p;
			Vector result = new Vector(this);
			p = result.a;

			for (i = 0; i < mCells; i++)
				p[i] = function(p[i], value, i);

			return result;
		}

		public unsafe Vector ApplyFunction(DoubleFunction1Dbl1Int function, int value)
		{
			int i;
			double* p;
			Vector result = new Vector(this);
			p = result.a;

			for (i = 0; i < mCells; i++)
				p[i] = function(p[i], value);

			return result;
		}

		public unsafe Vector ApplyFunction(DoubleFunction2Dbl function, double value)
		{
			int i;
			double* p;
			Vector result = new Vector(this);
			p = result.a;

			for (i = 0; i < mCells; i++)
				p[i] = function(p[i], value);

			return result;
		}

		public unsafe Vector ApplyFunction(DoubleFunction1Dbl function)
		{
			int i;
			double* p;
			Vector result = new Vector(this);
			p = result.a;

			for (i = 0; i < mCells; i++)
				p[i] = function(p[i]);

			return result;
		}

		/// <summary>
		/// Fills the Vector with random numbers.
		/// </summary>
		public void FillRandom()
		{
			FillRandom(0.0, 10.0, 0);
		}

		/// <summary>
		/// Fills the Vector with random numbers ranging from <paramref name="lowerBound" />
		/// to <paramref name="upperBound" />.
		/// </summary>
		/// <param name="lowerBound">The lower bound for the random number.</param>
		/// <param name="upperBound">The upper bound for the random number.</param>
		public void FillRandom(double lowerBound, double upperBound)
		{
			FillRandom(lowerBound, upperBound, 0);
		}

		/// <summary>
		/// Fills the Vector with random numbers ranging from <paramref name="lowerBound" /> to <paramref name="upperBound" />
		/// and rounds each number to the specificified number of decimals.
		/// </summary>
		/// <param name="lowerBound">The lower bound for the random numbers.</param>
		/// <param name="upperBound">The upper bound for the random numbers.</param>
		/// <param name="decimals">The number of decimals to round each number.</param>
		public unsafe void FillRandom(double lowerBound, double upperBound, int decimals)
		{
			int i;
			double range = upperBound - lowerBound;
			// RandomServer supplies the generator. NextDouble returns a value in [0, 1), so the
			// values fall in [lowerBound, upperBound) before rounding. Rounding can produce
			// upperBound itself.
			Random r = RandomServer.GetRandom();

			for (i = 0; i < mCells; i++)
				a[i] = Math.Round(r.NextDouble() * range + lowerBound, decimals);

		}

		/// <summary>
		/// Constructs a copy of <paramref name="vector"/>.
		/// </summary>
		public unsafe Vector(Vector vector) : this(vector.a, vector.mCells, 1)
		{
		}

		/// <summary>
		/// Restores a vector written by <see cref="GetObjectData"/>.
		/// </summary>
		protected unsafe Vector(SerializationInfo info, StreamingContext context)
		{
			double[] data = (double[])info.GetValue("data", typeof(double[]));
			mCells = data.Length;
			a = (double*)Marshal.AllocHGlobal(mCells * sizeof(double));
			Data = data;
		}

		/// <summary>
		/// Writes the values of the vector.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("data", Data);
		}

		/// <summary>
		/// Changes the number of elements, keeping the leading values and setting new ones to zero.
		/// </summary>
		/// <exception cref="InvalidSizeException">When the new size is less than 1 or greater than <see cref="MatrixLibrary.Licensing.MaxSize" />.</exception>
		public unsafe void Resize(int size)
		{
			if (size < 1 || size > Licensing.MaxSize) throw new InvalidSizeException();
			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));
			if (na == null) throw new OutOfMemoryException();
			int i;
			for (i = 0; i < size; i++) na[i] = i < mCells ? a[i] : 0.0;
			Marshal.FreeHGlobal((IntPtr)a);
			a = na;
			mCells = size;
		}

		/// <summary>
		/// Applies op to each pair of elements of two vectors of the same length.
		/// </summary>
		private static unsafe Vector ElementWise(Vector vector1, Vector vector2, DoubleFunction2Dbl op)
		{
			if (vector1.mCells != vector2.mCells) throw new SizeMismatchException();
			int i, size = vector1.mCells;
			double* na = (double*)Marshal.AllocHGlobal(size * sizeof(double));
			for (i = 0; i < size; i++) na[i] = op(vector1.a[i], vector2.a[i]);
			return new Vector(na, size);
		}

		public static Vector operator +(Vector vector1, Vector vector2)
		{
			return ElementWise(vector1, vector2, (x, y) => x + y);
		}

		public static Vector operator -(Vector vector1, Vector vector2)
		{
			return ElementWise(vector1, vector2, (x, y) => x - y);
		}

		public static Vector operator *(Vector vector1, Vector vector2)
		{
			return ElementWise(vector1, vector2, (x, y) => x * y);
		}

		public static Vector operator /(Vector vector1, Vector vector2)
		{
			return ElementWise(vector1, vector2, (x, y) => x / y);
		}

		public static bool operator !=(Vector vector1, Vector vector2)
		{
			return !(vector1 == vector2);
		}

		/// <summary>
		/// Computes the dot product of two vectors with BLAS routine "ddot".
		/// </summary>
		/// <exception cref="MatrixLibrary.SizeMismatchException">If the vectors have different sizes.</exception>
		public static unsafe double DotProduct(Vector vector1, Vector vector2)
		{
			if (vector1.mCells != vector2.mCells) throw new SizeMismatchException();
			return Module.cblas_ddot(vector1.mCells, vector1.a, 1, vector2.a, 1);
		}
	}
}
