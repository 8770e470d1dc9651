/*
 * xUnit checks of the real and complex matrix and vector types: arithmetic, shape and index
 * errors, structure changes, norms, sorting, normalizing, inverse and determinant, LU and SVD,
 * pseudo-inverse, rank and serialization. Expected values are worked by hand. Near compares real
 * results at 1e-10 and prints both matrices on failure. LicenceCheckerRefuses records which
 * operations throw LicenseException.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using Xunit;
using Zenvatra.MatrixLibrary;

namespace ZenvatraNML.Tests
{
	public class MatrixTests
	{
		static Matrix M(double[,] values) => new Matrix(values);

		/// <summary>
		/// Shared matrix with determinant 4·22 − 3·52 + 2·24 = −20, so it is invertible and of full
		/// rank.
		/// </summary>
		static readonly Matrix A = M(new double[,] { { 4, 3, 2 }, { 6, 3, 1 }, { 2, 5, 9 } });

		static void Near(Matrix expected, Matrix actual) =>
			Assert.True(expected.IsEqual(actual, 1e-10), $"expected\n{Dump(expected)}actual\n{Dump(actual)}");

		static string Dump(Matrix m)
		{
			var s = "";
			for (int r = 0; r < m.Rows; r++, s += "\n")
				for (int c = 0; c < m.Cols; c++) s += m[r, c] + " ";
			return s;
		}

		static Matrix Identity(int n)
		{
			// Identity relies on new Matrix(n, n) starting with zeros.
			var m = new Matrix(n, n);
			for (int i = 0; i < n; i++) m[i, i] = 1;
			return m;
		}

		[Fact]
		public void LicenceCheckerRefuses()
		{
			// Building a vector from an array or from a size and a value throws LicenseException,
			// and so does reading Licensing members.
			Assert.Throws<LicenseException>(() => new Vector(new double[] { 1, 2 }));
			Assert.Throws<LicenseException>(() => new Vector(3, 1.0));
			Assert.Throws<LicenseException>(() => Licensing.MaxSize);
			Assert.Throws<LicenseException>(() => Licensing.User);
			// Diagonal yields a vector without throwing, so Resize can be tested on its own.
			Vector v = M(new double[,] { { 1, 0 }, { 0, 2 } }).Diagonal();
			Assert.Throws<LicenseException>(() => v.Resize(4));
		}

		[Fact]
		public void Arithmetic()
		{
			Matrix a = M(new double[,] { { 1, 2 }, { 3, 4 } });
			Matrix b = M(new double[,] { { 5, 6 }, { 7, 8 } });
			Assert.Equal(new double[,] { { 6, 8 }, { 10, 12 } }, (a + b).ToArray());
			Assert.Equal(new double[,] { { -4, -4 }, { -4, -4 } }, (a - b).ToArray());
			// For example, (a·b)[0,0] = 1·5 + 2·7 = 19.
			Assert.Equal(new double[,] { { 19, 22 }, { 43, 50 } }, (a * b).ToArray());
			Assert.Equal(new double[,] { { 2, 4 }, { 6, 8 } }, (2.0 * a).ToArray());
			Assert.Equal(new double[,] { { -1, -2 }, { -3, -4 } }, (-a).ToArray());
			// The vector multiplies as a column: {1, 4} gives 1 + 8 = 9 and 3 + 16 = 19.
			Assert.Equal(new double[,] { { 9 }, { 19 } }, (a * a.Diagonal()).ToArray());
			Assert.True(a == new Matrix(a) && a != b);
			// Different shapes compare unequal even with a huge tolerance.
			Assert.False(a.IsEqual(M(new double[,] { { 1 }, { 3 } }), 1e9));
		}

		[Fact]
		public void SizeMismatchAndIndexErrors()
		{
			Matrix a = new Matrix(2, 3), b = new Matrix(2, 2);
			Assert.Throws<SizeMismatchException>(() => a + b);
			Assert.Throws<SizeMismatchException>(() => a - b);
			Assert.Throws<SizeMismatchException>(() => a * b);
			// The vector's length 2 does not match a's 3 columns.
			Assert.Throws<SizeMismatchException>(() => a * b.Diagonal());
			Assert.Throws<IndexOutOfBoundsException>(() => a[2, 0]);
			Assert.Throws<IndexOutOfBoundsException>(() => a[0, -1] = 1);
			Assert.Throws<InvalidSizeException>(() => new Matrix(0, 3));
			// Column index 3 is past the last index 2.
			Assert.Throws<IndexOutOfBoundsException>(() => a.SortRows(3));
		}

		[Fact]
		public void Structure()
		{
			Matrix a = M(new double[,] { { 1, 2, 3 }, { 4, 5, 6 } });
			Assert.Equal(new double[,] { { 1, 4 }, { 2, 5 }, { 3, 6 } }, a.Transpose().ToArray());
			Assert.Equal(new double[] { 1, 5 }, a.Diagonal().ToArray());
			// The diagonal of a 2 by 3 matrix has min(2, 3) entries, so the trace is 1 + 5.
			Assert.Equal(6, a.Trace());
			a.Resize(3, 2);
			// Resize keeps the overlapping top-left block and fills the new row with zeros.
			Assert.Equal(new double[,] { { 1, 2 }, { 4, 5 }, { 0, 0 } }, a.ToArray());
			a.Cols = 1;
			Assert.Equal(new double[,] { { 1 }, { 4 }, { 0 } }, a.ToArray());
			Assert.True(M(new double[,] { { 1, 7 }, { 7, 2 } }).IsSymmetric());
			Assert.False(A.IsSymmetric());
		}

		[Fact]
		public void Norms()
		{
			Matrix a = M(new double[,] { { 1, -2 }, { -3, 4 } });
			Assert.Equal(4, a.Norm(NormType.MaxAbsValue));
			// Largest column sum of absolute values: |−2| + |4| = 6.
			Assert.Equal(6, a.Norm(NormType.OneNorm));
			// Largest row sum: |−3| + |4| = 7.
			Assert.Equal(7, a.Norm(NormType.InfinityNorm));
			Assert.Equal(Math.Sqrt(30), a.Norm(NormType.FrobeniusNorm), 12);
		}

		[Fact]
		public void SortingReordersWholeRowsAndColumns()
		{
			Matrix a = M(new double[,] { { 3, 10 }, { 1, 20 }, { 2, 30 }, { 1, 40 } });
			a.SortRows(0, SortOrder.Ascending, out int[] rows);
			Assert.Equal(new double[,] { { 1, 20 }, { 1, 40 }, { 2, 30 }, { 3, 10 } }, a.ToArray());
			// Rows 1 and 3 share the key 1 and keep their original order, so the expected result
			// needs a stable sort.
			Assert.Equal(new[] { 1, 3, 2, 0 }, rows);
			a.SortCols(0, SortOrder.Descending, out int[] cols);
			Assert.Equal(new double[,] { { 20, 1 }, { 40, 1 }, { 30, 2 }, { 10, 3 } }, a.ToArray());
			// Sorting row 0 = {1, 20} in descending order puts column 1 first.
			Assert.Equal(new[] { 1, 0 }, cols);
		}

		[Fact]
		public void Normalizing()
		{
			Matrix a = M(new double[,] { { 1, 3 }, { 2, -3 }, { 3, 0 } });
			Matrix z = new Matrix(a);
			z.NormalizeCols(NormalizeMode.ZScores);
			// Column {1, 2, 3} has mean 2 and population variance 2/3, so its z-scores are
			// ∓1/sqrt(2/3) and 0. Column {3, −3, 0} has mean 0 and standard deviation sqrt(6).
			double s = 1 / Math.Sqrt(2.0 / 3);
			Near(M(new double[,] { { -s, 3 / Math.Sqrt(6) }, { 0, -3 / Math.Sqrt(6) }, { s, 0 } }), z);
			a.NormalizeCols(NormalizeMode.MaximumOne);
			// Each column is divided by its largest entry, which is 3 in both.
			Near(M(new double[,] { { 1 / 3.0, 1 }, { 2 / 3.0, -1 }, { 1, 0 } }), a);
			Vector v = M(new double[,] { { 3, 0 }, { 0, 4 } }).Diagonal();
			v.Normalize(NormalizeMode.UnitLength);
			// {3, 4} has length 5, and the vector is compared as a 2 by 1 matrix.
			Near(M(new double[,] { { 0.6 }, { 0.8 } }), v);
		}

		[Fact]
		public void InverseAndDeterminant()
		{
			Near(Identity(3), A * A.Inverse());
			Assert.Equal(-20, A.Determinant(), 10);
			// This matrix needs a row swap, and the swap's sign gives 0·0 − 1·2 = −2.
			Assert.Equal(-2, M(new double[,] { { 0, 1 }, { 2, 0 } }).Determinant(), 12);
			Matrix singular = M(new double[,] { { 1, 2 }, { 2, 4 } });
			// Exactly 0 is expected because the second row is twice the first.
			Assert.Equal(0, singular.Determinant());
			Assert.Throws<SingularMatrixException>(() => singular.Inverse());
			Assert.Throws<SingularMatrixException>(() => new LU(singular).Inverse());
			Assert.Throws<NotSquareMatrixException>(() => M(new double[,] { { 1, 0, 0 }, { 0, 1, 0 } }).Inverse());
			Assert.Throws<NotSquareMatrixException>(() => new Matrix(2, 3).Determinant());
		}

		[Fact]
		public void LUFactorsAsPTimesLTimesU()
		{
			foreach (Matrix a in new[] { A, M(new double[,] { { 1, 2 }, { 3, 4 }, { 5, 6 } }), M(new double[,] { { 1, 2, 3 }, { 4, 5, 7 } }) })
			{
				LU lu = new LU(a);
				// The permutation multiplies on the left of L·U, so a = P·L·U rather than P·a =
				// L·U. The loop covers square, tall and wide input.
				Near(a, lu.P * lu.L * lu.U);
				Assert.False(lu.IsSingular);
			}
		}

		[Fact]
		public void SVDReconstructsTallAndWide()
		{
			foreach (Matrix a in new[] { M(new double[,] { { 1, 2 }, { 3, 4 }, { 5, 6 } }), M(new double[,] { { 1, 2, 3 }, { 4, 5, 7 } }) })
			{
				SVD svd = new SVD(a);
				Assert.True(svd.Succeeded);
				Near(a, svd.U * svd.S * svd.V.Transpose());
				Near(a, svd.U * svd.S * svd.VH);
				// The columns of V must be orthonormal.
				Near(Identity(a.Cols), svd.V.Transpose() * svd.V);
			}
			// With true as the second argument U stays null. The singular values of [[0, 3], [−4,
			// 0]] are 4 and 3, in descending order.
			SVD d = new SVD(M(new double[,] { { 0, 3 }, { -4, 0 } }), true);
			Assert.Equal(new double[] { 4, 3 }, d.SingularValues.ToArray());
			Assert.Null(d.U);
			Assert.Throws<IndexOutOfBoundsException>(() => d[2]);
		}

		[Fact]
		public void PseudoInverseAndRank()
		{
			Matrix a = M(new double[,] { { 1, 2 }, { 2, 4 }, { 3, 6 } });
			// Every row is a multiple of [1, 2], so the rank is 1.
			Assert.Equal(1, a.Rank());
			Assert.Equal(3, A.Rank());
			Matrix p = a.PseudoInverse();
			Near(a, a * p * a);
			Near(p, p * a * p);
			// For rank one, a = u·vᵀ with u = {1, 2, 3} and v = {1, 2}, so the pseudo-inverse is
			// v·uᵀ / (|u|²·|v|²) = v·uᵀ / (14·5) = v·uᵀ / 70.
			Near(M(new double[,] { { 1, 2, 3 }, { 2, 4, 6 } }) * (1 / 70.0), p);
			// With a 1e-12 cutoff no singular value of A is dropped, so the pseudo-inverse equals
			// the inverse.
			Near(A.Inverse(), A.PseudoInverse(1e-12));
		}

		[Fact]
		public void VectorOperations()
		{
			Vector u = M(new double[,] { { 1, 0 }, { 0, 2 } }).Diagonal();
			Vector v = M(new double[,] { { 3, 0 }, { 0, 4 } }).Diagonal();
			Assert.Equal(new double[] { 4, 6 }, (u + v).ToArray());
			Assert.Equal(new double[] { -2, -2 }, (u - v).ToArray());
			// * and / act element by element: {1·3, 2·4} and {3/1, 4/2}.
			Assert.Equal(new double[] { 3, 8 }, (u * v).ToArray());
			Assert.Equal(new double[] { 3, 2 }, (v / u).ToArray());
			Assert.Equal(11, Vector.DotProduct(u, v));
			Assert.True(u != v && u == new Vector(u));
			// The equality operators accept null on either side.
			Assert.True(u != null && !(null == u) && (Vector)null == null);
			Vector three = A.Diagonal();
			Assert.Throws<SizeMismatchException>(() => u + three);
			Assert.Throws<SizeMismatchException>(() => u.DotProduct(three));
		}

		[Fact]
		public void ComplexArithmeticAndFactorizations()
		{
			CMatrix a = new CMatrix(new complex[,] { { new complex(1, 1), new complex(2, 0) }, { new complex(0, -1), new complex(3, 2) } });
			CMatrix b = new CMatrix(new complex[,] { { new complex(0, 1), 1 }, { 2, new complex(1, -1) } });
			// (1 + i)·i + 2·2 = −1 + i + 4 = 3 + i.
			Assert.Equal(new complex(3, 1), (a * b)[0, 0]);
			Assert.Equal(new complex(1, 2), (a + b)[0, 0]);
			Assert.Equal(new complex(-2, -1), (a - b)[1, 0]);
			Assert.Equal(new complex(0, 1), (-a)[1, 0]);
			Assert.Equal(new complex(1, 5), (a * new complex(1, 1))[1, 1]);
			CVector x = new CVector(new complex[] { 1, new complex(0, 1) });
			Assert.Equal(new complex(-2, 2), (a * x)[1, 0]);
			Assert.Equal(new complex(0, 1), a.Adjoint()[0, 1]);
			// |1+i|² + |2|² + |−i|² + |3+2i|² = 2 + 4 + 1 + 13 = 20.
			Assert.Equal(Math.Sqrt(2 + 4 + 1 + 13), a.Norm(NormType.FrobeniusNorm), 12);
			// The determinant is checked against ad − bc worked out in complex arithmetic.
			complex det = a.Determinant() - (new complex(1, 1) * new complex(3, 2) - new complex(2, 0) * new complex(0, -1));
			Assert.True(Math.Abs(det.Real) + Math.Abs(det.Imag) < 1e-12);
			CMatrix id = new CMatrix(2, 2);
			id[0, 0] = id[1, 1] = 1;
			Assert.True(id.IsEqual(a * a.Inverse(), 1e-12));
			Assert.False(a.IsEqual(new CMatrix(new complex[,] { { new complex(1, 1) }, { new complex(0, -1) } }), 1e9));
			CLU lu = new CLU(a);
			Assert.True(a.IsEqual(lu.P * lu.L * lu.U, 1e-12));
			CMatrix tall = new CMatrix(new complex[,] { { 1, new complex(0, 2) }, { new complex(3, -1), 4 }, { 5, new complex(6, 1) } });
			CSVD svd = new CSVD(tall);
			Assert.True(tall.IsEqual(svd.U * svd.S.ToCMatrix() * svd.VH, 1e-12));
			CMatrix p = tall.PseudoInverse();
			Assert.True(tall.IsEqual(tall * p * tall, 1e-12));
			Assert.Equal(2, tall.Rank());
			Assert.Throws<SingularMatrixException>(() => new CMatrix(2, 2).Inverse());
			// A 3 by 2 matrix cannot multiply another 3 by 2 matrix.
			Assert.Throws<SizeMismatchException>(() => tall * tall);
		}

		[Fact]
		public void ComplexVectorOperations()
		{
			CVector u = new CVector(new complex[] { new complex(1, 1), 2 });
			CVector v = new CVector(new complex[] { new complex(0, 1), new complex(1, -1) });
			Assert.Equal(new complex[] { new complex(1, 2), new complex(3, -1) }, (u + v).ToArray());
			Assert.Equal(new complex[] { new complex(-1, 1), new complex(2, -2) }, (u * v).ToArray());
			// (1 + i)/i = 1 − i and 2/(1 − i) = 1 + i.
			Assert.Equal(new complex[] { new complex(1, -1), new complex(1, 1) }, (u / v).ToArray());
			Assert.Equal(new complex[] { new complex(0, -1), new complex(0.5, -0.5) }, (new complex(1, -1) / u).ToArray());
			Assert.Equal(new complex[] { new complex(0, 1), new complex(1, 0) }, (u - new complex(1, 0)).ToArray());
			// No conjugation: (1 + i)·i + 2·(1 − i) = 1 − i, whereas conjugating u would give 3 −
			// i.
			Assert.Equal(new complex(1, -1), CVector.DotProduct(u, v));
			Assert.True(u != v && u == new CVector(u));
			Assert.True(u != null && !(null == u) && (CVector)null == null);
			u.Resize(3);
			Assert.Equal(new complex[] { new complex(1, 1), 2, 0 }, u.ToArray());
			Assert.Throws<SizeMismatchException>(() => u - v);
		}

		static T RoundTrip<T>(T value, bool binary)
		{
			using var stream = new MemoryStream();
			var formatter = new BinaryFormatter();
			var serializer = new DataContractSerializer(typeof(T), new[] { typeof(double[]) });
			if (binary) formatter.Serialize(stream, value); else serializer.WriteObject(stream, value);
			// Rewinds, so reading starts at the serialized data instead of the end of the stream.
			stream.Position = 0;
			return (T)(binary ? formatter.Deserialize(stream) : serializer.ReadObject(stream));
		}

		[Theory, InlineData(false), InlineData(true)]
		public void SerializationRoundTrip(bool binary)
		{
			// The local function captures binary, so each round trip below uses the serializer
			// chosen by the theory data.
			T RoundTrip<T>(T value) => MatrixTests.RoundTrip(value, binary);
			Matrix a = M(new double[,] { { 1, 2, 3 }, { 4, 5, 6 } });
			Assert.True(a == RoundTrip(a));
			Vector v = a.Diagonal();
			Assert.True(v == RoundTrip(v));
			Assert.Equal(new complex(1, -2), RoundTrip(new complex(1, -2)));
			CMatrix c = a.ToCMatrix() * new complex(0, 1);
			Assert.True(c.IsEqual(RoundTrip(c), 0) && RoundTrip(c).Rows == 2);
			CVector cv = c.Diagonal();
			Assert.True(cv == RoundTrip(cv));
		}
	}
}
