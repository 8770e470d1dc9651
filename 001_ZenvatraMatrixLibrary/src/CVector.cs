/*
 * Holds a vector of complex numbers in an unmanaged buffer from Marshal.AllocHGlobal and gives it
 * element-wise arithmetic, conversions, BLAS norms and binary serialization. The public
 * constructors and the three-argument internal one allocate a fresh buffer and copy into it, while
 * the two-argument internal constructor adopts a pointer as it is. Every operator and
 * ApplyFunction first copies the left vector through the copy constructor and then rewrites that
 * copy, so operands are left unchanged. Complex division always goes through Quotient, and
 * serialization flattens the buffer into one double array that the protected constructor reads
 * back.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;


namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Summary description for CVector.
	/// </summary>
	[Serializable]	public partial class CVector : ICloneable, ISerializable
	{
		/// <summary>
		/// Element count; every loop and BLAS call below uses it as the buffer length.
		/// </summary>
		unsafe internal int mCells;
	
		/// <summary>
		/// The unmanaged element buffer; GetObjectData writes its values explicitly instead.
		/// </summary>
		[NonSerialized]
		unsafe internal complex * a;
	
		/// <summary>
		/// Adopts newa without copying, so this vector and the caller share one buffer.
		/// </summary>
		unsafe internal CVector(complex * newa, int size)
		{
			mCells = size;
			a = newa;
		}
	
		//-----------------------------------------------------------
		// Properties
		//-----------------------------------------------------------
		unsafe public complex[] Data
		{
			// Returns a new managed copy, so changing the array does not change the vector.
			get 
			{
				complex[]  result;

				result = new complex[mCells];

				for (int i = 0; i < mCells; i++)
					result[i] = a[i];
                
				return result;
			}
			// Copies the first mCells elements of value into the buffer; value's own length is not
			// checked.
			set
			{
				for (int i = 0; i < mCells; i++)
					a[i] = value[i];
			}
		}
	
		//-----------------------------------------------------------
		public int Length
		{
			// Setting the current length does nothing, so no reallocation happens then.
			set
			{
				if (value != mCells)
					Resize(value);
			}
			get 
			{
				return mCells;
			}
		}



		//-----------------------------------------------------------
		// Overloaded operators
		//-----------------------------------------------------------
		unsafe public static implicit operator CMatrix(CVector vector)
		{
			// Builds an mCells-by-1 matrix from this vector's buffer pointer.
			return new CMatrix(vector.a, vector.mCells, 1);
		}
	    
		//-----------------------------------------------------------
		public static implicit operator complex[] (CVector vector)
		{
			// Same copy as ToArray.
			return vector.ToArray();
		}

		//-----------------------------------------------------------
		public static implicit operator CVector(complex[] array)
		{
			// Goes through the public array constructor, so the new vector gets its own buffer.
			return new CVector(array);
		}

		//-----------------------------------------------------------
		unsafe public static bool operator==(CVector vector1, CVector vector2)
		{
			// Two nulls are equal and exactly one null is unequal. Vectors of different lengths are
			// never equal. Otherwise the first unequal element ends the check.
			if ((object)vector1 == null || (object)vector2 == null)
				return (object)vector1 == (object)vector2;
			if (vector1.mCells != vector2.mCells)
				return false;
			
			for (int i = 0; i < vector1.mCells; i++)
			{
				if (vector1.a[i] != vector2.a[i])
					return false;
			}
			return true;
		}

		//-----------------------------------------------------------
		public static CVector Add(CVector vector,complex scalar)
		{
			return vector + scalar;
		}

		//-----------------------------------------------------------
		public static CVector Add(CVector vector1,CVector vector2)
		{
			return vector1 + vector2;
		}

		//-----------------------------------------------------------
		public static CVector Subtract(complex scalar, CVector vector)
		{
			return scalar - vector;
		}

		//-----------------------------------------------------------
		public static CVector Subtract(CVector vector,complex scalar)
		{
			return vector - scalar;
		}

		//-----------------------------------------------------------
		public static CVector Subtract(CVector vector1,CVector vector2)
		{
			return vector1 - vector2;
		}

		//-----------------------------------------------------------
		public static CVector Multiply(CVector vector,complex scalar)
		{
			return vector * scalar;
		}

		//-----------------------------------------------------------
		public static CVector Multiply(CVector vector1,CVector vector2)
		{
			// Element-wise product, not a dot product; see DotProduct for that.
			return vector1 * vector2;
		}

		//-----------------------------------------------------------
		public static CVector Divide(complex scalar, CVector vector)
		{
			return scalar / vector;
		}

		//-----------------------------------------------------------
		public static CVector Divide(CVector vector, complex scalar)
		{
			return vector / scalar;
		}

		//-----------------------------------------------------------
		public static CVector Divide(CVector vector1, CVector vector2)
		{
			return vector1 / vector2;
		}

		//-----------------------------------------------------------
		// Methods
		//-----------------------------------------------------------
		public complex DotProduct(CVector vector)
		{
			return DotProduct(this, vector);
		}


		//-----------------------------------------------------------
		unsafe public double Norm()
		{
			// BLAS dznrm2 with stride 1: the Euclidean length over all real and imaginary parts.
			return Module.cblas_dznrm2(mCells, a, 1);
		}

		//-----------------------------------------------------------
		unsafe public double AbsSum()
		{
			// BLAS dzasum adds |Re| + |Im| of each element, not the modulus: (3,4) gives 7, not 5.
			return Module.cblas_dzasum(mCells, a, 1);
		}

		//-----------------------------------------------------------
		unsafe public complex Sum()
		{
			// Starting from zero means a zero-length vector sums to 0.
			complex localsum = new complex(0,0);

			for (int i = 0; i < mCells; i++)
			{
				localsum = localsum + a[i];
			}

			return localsum;
		}

		//-----------------------------------------------------------
		unsafe public complex[] ToArray()
		{
			complex[]  result;

			result = new complex[mCells];

			for (int i = 0; i < mCells; i++)
				result[i] = a[i];
                
			return result;            
		}

		//-----------------------------------------------------------
		unsafe public CMatrix ToCMatrix()
		{
			return new CMatrix(a, mCells, 1);
		}

		//-----------------------------------------------------------
		unsafe public virtual object Clone()
		{
			// The three-argument constructor copies into a new buffer, so the clone is
			// independent.
			return new CVector(a, mCells, 1);
		}


		//-----------------------------------------------------------
		unsafe public CVector ApplyFunction(ComplexFunction2Cmp2Int function, complex value1, int value2)
		{
			// Works on a copy; the callback also gets each element's index i.
			CVector newVector = new CVector(this);
    
			complex * d = newVector.a;
			for (int i = 0; i < mCells; i++)
				d[i] = function(d[i], value1, value2, i);

			return newVector;
		}

		//-----------------------------------------------------------
		unsafe public CVector ApplyFunction(ComplexFunction1Cmp2Int function, int value)
		{
			CVector newVector = new CVector(this);

			complex * d = newVector.a;
			for (int i = 0; i < mCells; i++)
				d[i] = function(d[i], value, i);

			return newVector;
		}

		//-----------------------------------------------------------
		unsafe public CVector ApplyFunction(ComplexFunction1Cmp1Int function, int value)
		{
			CVector newVector = new CVector(this);

			complex * d = newVector.a;
			for (int i = 0; i < mCells; i++)
				d[i] = function(d[i], value);

			return newVector;
		}



		unsafe public CVector ApplyFunction(ComplexFunction2Cmp function, complex value)
		{
			CVector newVector = new CVector(this);

			complex * d = newVector.a;
			for (int i = 0; i < mCells; i++)
				d[i] = function(d[i], value);

			return newVector;
		}

		//-----------------------------------------------------------
		unsafe public CVector ApplyFunction(ComplexFunction1Cmp function)
		{
			CVector newVector = new CVector(this);
			
			complex * d = newVector.a;
			for (int i = 0; i < mCells; i++)
				d[i] = function(d[i]);

			return newVector;
		}

		//-----------------------------------------------------------
		/// <summary>Procedure filling a vector with walues of a uniform generator within a
		/// default interval of bounds 0 and 10.</summary>
		public void FillRandom()
		{
			// Rounds to 0 decimals, so the elements get whole-number parts from 0 to 10 (9.6
			// rounds up to 10).
			FillRandom(0, 10, 0);
		}

		//-----------------------------------------------------------
		/// <summary>Procedure filling a vector with walues of a uniform generator within an
		/// interval of given bounds.</summary>
		public void FillRandom(double lowerBound, double upperBound)
		{
			// Also rounds to 0 decimals, so the parts are whole numbers.
			FillRandom(lowerBound, upperBound, 0);
		}

		//-----------------------------------------------------------
		// Constructors
		//-----------------------------------------------------------
		unsafe public CVector(complex[] array)
		{
			// A null array throws NullReferenceException here, before any allocation.
			mCells = array.Length;
			a = (complex *)Marshal.AllocHGlobal(mCells * sizeof(complex));
			if (a == null) throw new OutOfMemoryException();
			Data = array;
		}

		/// <summary>
		/// A vector of size elements, all zero.
		/// </summary>
		unsafe public CVector(int size) : this(new complex[CheckedSize(size)])
		{
		}

		/// <summary>
		/// Copies with stride 1, so the new vector owns a separate buffer.
		/// </summary>
		unsafe public CVector(CVector vector) : this(vector.a, vector.mCells, 1)
		{
		}

		/// <summary>
		/// Copies size elements taken every step elements apart from newa into a new contiguous
		/// buffer.
		/// </summary>
		unsafe internal CVector(complex * newa, int size, int step)
		{
			// Reads every step-th element: size 3 with step 2 takes newa[0], newa[2] and newa[4].
			mCells = size;
			a = (complex *)Marshal.AllocHGlobal(mCells * sizeof(complex));
			Module.cblas_zcopy(mCells, newa, step, a, 1);
		}

		/// <summary>
		/// Restores a vector written by <see cref="GetObjectData"/>.
		/// </summary>
		unsafe protected CVector(SerializationInfo info, StreamingContext context)
		{
			// The array holds two doubles per element, so 6 doubles give 3 elements; they are
			// copied straight in as real/imaginary pairs.
			double[] data = (double[])info.GetValue("data", typeof(double[]));
			mCells = data.Length / 2;
			a = (complex *)Marshal.AllocHGlobal(mCells * sizeof(complex));
			Marshal.Copy(data, 0, (IntPtr)a, data.Length);
		}

		/// <summary>
		/// Writes the values as one double[], real then imaginary part of each element.
		/// </summary>
		unsafe public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Example: 3 elements give 6 doubles, in the order Re0, Im0, Re1, Im1, Re2, Im2.
			double[] data = new double[2 * mCells];
			Marshal.Copy((IntPtr)a, data, 0, data.Length);
			info.AddValue("data", data);
		}

		/// <summary>
		/// Called inside CVector(int)'s constructor chain, so a size below 1 throws before the
		/// array is made.
		/// </summary>
		private static int CheckedSize(int size)
		{
			if (size < 1) throw new InvalidSizeException();
			return size;
		}

		//-----------------------------------------------------------
		/// <summary>
		/// Keeps the leading elements and sets new ones to zero.
		/// </summary>
		unsafe public void Resize(int size)
		{
			// Takes a zeroed buffer of the new size from a temporary vector. Going from 3 to 5
			// copies 3 elements and leaves 2 zeros, and going from 5 to 2 keeps the first 2. A
			// size below 1 throws before the old buffer is freed.
			complex * na = new CVector(size).a;
			Module.cblas_zcopy(Math.Min(size, mCells), a, 1, na, 1);
			// The old buffer is released only after its elements have been copied.
			Marshal.FreeHGlobal((IntPtr)a);
			a = na;
			mCells = size;
		}

		//-----------------------------------------------------------
		unsafe private static CVector ElementWise(CVector vector1, CVector vector2, ComplexFunction2Cmp op)
		{
			// Both operands must have the same length; any mismatch throws.
			if (vector1.mCells != vector2.mCells)
				throw new SizeMismatchException();

			// The result starts as a copy of vector1, and each element is then replaced by op.
			CVector newVector = new CVector(vector1);
			for (int i = 0; i < vector1.mCells; i++)
				newVector.a[i] = op(vector1.a[i], vector2.a[i]);
			return newVector;
		}

		//-----------------------------------------------------------
		/// <summary>
		/// x / y with LAPACK's robust complex division "dladiv".
		/// </summary>
		unsafe private static complex Quotient(complex x, complex y)
		{
			complex q;
			// Passes the addresses of the parameter copies' parts to LAPACK dladiv, which writes
			// the real and imaginary parts of x / y into q.
			Module.dladiv(&x.Real, &x.Imag, &y.Real, &y.Imag, &q.Real, &q.Imag);
			return q;
		}

		public static CVector operator +(CVector vector, complex scalar)
		{
			// The lambda captures scalar, so one value is applied to every element.
			return vector.ApplyFunction(x => x + scalar);
		}

		public static CVector operator -(complex scalar, CVector vector)
		{
			return vector.ApplyFunction(x => scalar - x);
		}

		public static CVector operator -(CVector vector, complex scalar)
		{
			return vector.ApplyFunction(x => x - scalar);
		}

		public static CVector operator *(CVector vector, complex scalar)
		{
			return vector.ApplyFunction(x => x * scalar);
		}

		public static CVector operator /(complex scalar, CVector vector)
		{
			// Divides the scalar by each element, so { 2, 4 } under 8 gives { 4, 2 }.
			return vector.ApplyFunction(x => Quotient(scalar, x));
		}

		public static CVector operator /(CVector vector, complex scalar)
		{
			return vector.ApplyFunction(x => Quotient(x, scalar));
		}

		public static CVector operator +(CVector vector1, CVector vector2)
		{
			return ElementWise(vector1, vector2, (x, y) => x + y);
		}

		public static CVector operator -(CVector vector1, CVector vector2)
		{
			return ElementWise(vector1, vector2, (x, y) => x - y);
		}

		public static CVector operator *(CVector vector1, CVector vector2)
		{
			// Element-wise: { 1, 2 } * { 3, 4 } gives { 3, 8 }.
			return ElementWise(vector1, vector2, (x, y) => x * y);
		}

		public static CVector operator /(CVector vector1, CVector vector2)
		{
			return ElementWise(vector1, vector2, Quotient);
		}

		public static bool operator !=(CVector vector1, CVector vector2)
		{
			return !(vector1 == vector2);
		}

		//-----------------------------------------------------------
		/// <summary>
		/// Sum of the products of matching elements, without conjugation.
		/// </summary>
		unsafe public static complex DotProduct(CVector vector1, CVector vector2)
		{
			if (vector1.mCells != vector2.mCells)
				throw new SizeMismatchException();

			// Without conjugation, { 1+i } with itself gives (1+i)(1+i) = 2i, not 2.
			complex sum = complex.Zero;
			for (int i = 0; i < vector1.mCells; i++)
				sum = sum + vector1.a[i] * vector2.a[i];
			return sum;
		}

		//-----------------------------------------------------------
		/// <summary>Procedure filling a vector with values of a uniform generator within an
		/// interval of given bounds, real and imaginary parts drawn separately and rounded to
		/// the given number of decimals.</summary>
		unsafe public void FillRandom(double lowerBound, double upperBound, int decimals)
		{
			// NextDouble lies in [0, 1), so each part starts in [lowerBound, upperBound) before
			// rounding, and rounding may reach upperBound.
			double range = upperBound - lowerBound;
			Random r = RandomServer.GetRandom();

			for (int i = 0; i < mCells; i++)
			{
				// The real and imaginary parts use two separate draws, real first.
				a[i].Real = Math.Round(r.NextDouble() * range + lowerBound, decimals);
				a[i].Imag = Math.Round(r.NextDouble() * range + lowerBound, decimals);
			}
		}
	}
}
