/*
 * xUnit checks of the real factorizations QR, LQ, Cholesky, Eigen and SymEigen, plus z-score
 * normalization of a vector. Results are checked through identities that do not depend on sign
 * choices. Eigenpairs are tested in complex arithmetic because a real matrix can have complex
 * eigenvalues.
 */
using System;
using Xunit;
using Zenvatra.MatrixLibrary;

namespace ZenvatraNML.Tests
{
	public class DecompositionTests
	{
		const double Tol = 1e-10;

		static Matrix M(double[,] values) => new Matrix(values);

		// v is a nonzero column with A·v = λ·v, or with yᴴ·A = λ·yᴴ when left.
		static void AssertEigenpair(CMatrix a, CMatrix v, complex lambda, bool left)
		{
			// A zero vector satisfies any eigen equation, so its norm must first exceed 0.5.
			Assert.True(v.Norm(NormType.FrobeniusNorm) > 0.5);
			if (left) { v = v.Adjoint(); Assert.True((v * a).IsEqual(v * lambda, Tol)); }
			else Assert.True((a * v).IsEqual(v * lambda, Tol));
		}

		[Fact]
		public void QRWithPivoting()
		{
			Matrix a = M(new double[,] { { 1, 2, 3 }, { 4, 5, 6 }, { 7, 8, 10 }, { 1, 0, 1 } });
			Matrix a0 = new Matrix(a);
			QR qr = new QR(a);
			Matrix r = qr.R, ap = a * qr.P;
			Assert.True(a == a0);
			Assert.True((r.Transpose() * r).IsEqual(ap.Transpose() * ap, Tol));
			// Column pivoting keeps the magnitudes on the diagonal of R non-increasing.
			Assert.True(Math.Abs(r[0, 0]) >= Math.Abs(r[1, 1]) && Math.Abs(r[1, 1]) >= Math.Abs(r[2, 2]));
			int[] piv = qr.Pivots;
			// Column k of P has its single 1 in row piv[k], so the pivots are zero-based and
			// column k of A·P is column piv[k] of A.
			for (int k = 0; k < 3; k++) Assert.Equal(1.0, qr.P[piv[k], k]);
		}

		[Fact]
		public void LQFactor()
		{
			Matrix a = M(new double[,] { { 1, 2, 3 }, { 4, 5, 7 } });
			Matrix l = new LQ(a).L;
			Assert.True((l * l.Transpose()).IsEqual(a * a.Transpose(), Tol));
			Assert.Equal(0.0, l[0, 1]);
		}

		[Fact]
		public void CholeskyFactor()
		{
			Matrix a = M(new double[,] { { 4, 2, 2 }, { 2, 5, 3 }, { 2, 3, 6 } });
			Cholesky c = new Cholesky(a);
			Assert.True(c.Succeeded);
			Assert.True((c.L * c.L.Transpose()).IsEqual(a, Tol));
			Assert.Equal(0.0, c.L[0, 2]);

			// [[1, 2], [2, 1]] has eigenvalues 3 and -1, so it is not positive definite.
			Cholesky bad = new Cholesky(M(new double[,] { { 1, 2 }, { 2, 1 } }));
			Assert.False(bad.Succeeded);
			Assert.Null(bad.L);
		}

		[Fact]
		public void NotSquareThrows()
		{
			Matrix a = new Matrix(2, 3);
			Assert.Throws<NotSquareMatrixException>(() => new Cholesky(a));
			Assert.Throws<NotSquareMatrixException>(() => new Eigen(a));
			Assert.Throws<NotSquareMatrixException>(() => new SymEigen(a));
		}

		[Theory]
		[InlineData(false)] // [[0,-1],[1,0]]: the pair ±i
		[InlineData(true)]  // one real eigenvalue before a complex pair
		public void EigenPairs(bool threeByThree)
		{
			Matrix a = threeByThree
				? M(new double[,] { { 3, 1, 0 }, { 0, 1, 2 }, { 1, -2, 1 } })
				: M(new double[,] { { 0, -1 }, { 1, 0 } });
			CMatrix ca = a.ToCMatrix();
			Eigen e = new Eigen(a);
			Assert.True(e.Succeded);
			// Requires a complex eigenvalue, so the checks below reach complex eigenvectors.
			Assert.NotEqual(0.0, e.get_Eigenvalue(e.Size - 1).Imag);
			for (int i = 0; i < e.Size; i++)
			{
				AssertEigenpair(ca, e.get_Eigenvector(i).ToCMatrix(), e.get_Eigenvalue(i), false);
				AssertEigenpair(ca, e[i].ToCMatrix(), e.get_Eigenvalue(i), true);
			}
			// The same through the properties: A·V = V·D and Yᴴ·A = D·Yᴴ.
			Assert.True((ca * e.Eigenvectors).IsEqual(e.Eigenvectors * e.D, Tol));
			Assert.True((e.LeftEigenvectors.Adjoint() * ca).IsEqual(e.D * e.LeftEigenvectors.Adjoint(), Tol));
			// Zero matrices would satisfy both equations, so their norms must exceed 1.
			Assert.True(e.Eigenvectors.Norm(NormType.FrobeniusNorm) > 1 && e.LeftEigenvectors.Norm(NormType.FrobeniusNorm) > 1);

			Eigen right = new Eigen(a, BalanceType.None, false, true);
			Assert.Null(right.LeftEigenvectors);
			// Without left eigenvectors the indexer also returns null.
			Assert.Null(right[0]);
			Assert.True((ca * right.Eigenvectors).IsEqual(right.Eigenvectors * right.D, Tol));
		}

		[Fact]
		public void SymEigenPairs()
		{
			Matrix a = M(new double[,] { { 2, 1, 0 }, { 1, 3, 1 }, { 0, 1, 4 } });
			SymEigen s = new SymEigen(a);
			Assert.True(s.Succeded);
			Assert.True((a * s.Eigenvectors).IsEqual(s.Eigenvectors * s.D, Tol));
		}

		[Fact]
		public void ZScores()
		{
			// The diagonal {1, 3} has mean 2 and population standard deviation 1, so the z-scores
			// are -1 and 1. Dividing by n-1 would give about ±0.707 instead.
			Vector v = M(new double[,] { { 1, 0 }, { 0, 3 } }).Diagonal();
			v.Normalize(NormalizeMode.ZScores);
			Assert.Equal(new[] { -1.0, 1.0 }, v.ToArray());
		}
	}
}
