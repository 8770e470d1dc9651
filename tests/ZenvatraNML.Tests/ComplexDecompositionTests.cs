/*
 * xUnit checks of the complex factorizations CQR, CLQ, CCholesky, CEigen and CSymEigen on small
 * fixed matrices. Each check uses an identity that holds whatever unit or phase factors the
 * factorization picks, and compares with IsEqual at 1e-9.
 */
using Xunit;
using Zenvatra.MatrixLibrary;

namespace ZenvatraNML.Tests
{
	public class ComplexDecompositionTests
	{
		const double Tol = 1e-9;

		static complex c(double re, double im = 0) => new complex(re, im);

		// A general (non-Hermitian) complex 3 by 3 matrix.
		static CMatrix General() => new CMatrix(new complex[,] {
			{ c(1, 2), c(3), c(0, -1) },
			{ c(-2, 1), c(4, 1), c(1) },
			{ c(0, 3), c(1, -1), c(2, 2) } });

		// Hermitian positive definite, eigenvalues 1, 3 and 5.
		static CMatrix Hermitian() => new CMatrix(new complex[,] {
			{ c(2), c(0, 1), c(0) },
			{ c(0, -1), c(2), c(0) },
			{ c(0), c(0), c(5) } });

		[Fact]
		public void QRWithPivotingReproducesTheGramMatrix()
		{
			CMatrix a = new CMatrix(new complex[,] {
				{ c(1, 1), c(2), c(0, 3) }, { c(0, -1), c(5, 2), c(1) },
				{ c(3), c(1, -4), c(2, 2) }, { c(-1, 2), c(0), c(4) } });
			CMatrix copy = new CMatrix(a);
			CQR qr = new CQR(a);
			CMatrix ap = a * qr.P, r = qr.R;
			// Q is unitary, so Rᴴ·R equals (A·P)ᴴ·(A·P) without forming Q, and any phase on a row
			// of R cancels.
			Assert.True((r.Adjoint() * r).IsEqual(ap.Adjoint() * ap, Tol));
			// A tolerance of 0 demands that the input is exactly as before.
			Assert.True(a.IsEqual(copy, 0));
		}

		[Fact]
		public void LQReproducesTheGramMatrix()
		{
			CMatrix a = new CMatrix(new complex[,] {
				{ c(1, 1), c(2), c(0, 3), c(1, -1) }, { c(0, -1), c(5, 2), c(1), c(2) } });
			CMatrix l = new CLQ(a).L;
			Assert.True((l * l.Adjoint()).IsEqual(a * a.Adjoint(), Tol));
		}

		[Fact]
		public void CholeskyFactorsHermitianPositiveDefiniteOnly()
		{
			// G·Gᴴ is positive semidefinite, and adding the positive definite Hermitian() makes
			// the sum positive definite.
			CMatrix h = General() * General().Adjoint() + Hermitian();
			CCholesky ch = new CCholesky(h);
			Assert.True(ch.Succeeded);
			Assert.True((ch.L * ch.L.Adjoint()).IsEqual(h, Tol));
			// [[1, 2i], [-2i, 1]] has eigenvalues 1 ± 2, that is 3 and -1, so the factorization
			// must fail.
			CCholesky bad = new CCholesky(new CMatrix(new complex[,] { { c(1), c(0, 2) }, { c(0, -2), c(1) } }));
			Assert.False(bad.Succeeded);
			Assert.Null(bad.L);
		}

		[Fact]
		public void EigenSatisfiesRightAndLeftEquations()
		{
			CMatrix a = General();
			CEigen e = new CEigen(a);
			Assert.True(e.Succeded);
			for (int i = 0; i < 3; i++)
			{
				complex lambda = e.get_Eigenvalue(i);
				// The test treats the indexer as the i-th left eigenvector y, so yᴴ·A = λ·yᴴ must
				// hold.
				CMatrix v = e.get_Eigenvector(i), yh = ((CMatrix)e[i]).Adjoint();
				Assert.True((a * v).IsEqual(v * lambda, Tol));
				Assert.True((yh * a).IsEqual(yh * lambda, Tol));
			}
			CEigen right = new CEigen(a, BalanceType.None, false, true);
			Assert.Null(right.LeftEigenvectors);
			Assert.True((a * right.Eigenvectors).IsEqual(right.Eigenvectors * right.D, Tol));
		}

		[Fact]
		public void SymEigenGivesRealEigenvalues()
		{
			CMatrix h = Hermitian();
			CSymEigen s = new CSymEigen(h);
			Assert.True(s.Succeded);
			double[] expected = { 1, 3, 5 };
			for (int i = 0; i < 3; i++)
			{
				// The block [[2, i], [-i, 2]] has eigenvalues 2 ± 1, so together with 5 the order
				// is ascending.
				Assert.Equal(expected[i], s.get_Eigenvalue(i), 9);
				CMatrix v = s[i];
				Assert.True((h * v).IsEqual(v * c(expected[i]), Tol));
			}
		}

		[Fact]
		public void NonSquareMatricesAreRefused()
		{
			CMatrix a = new CMatrix(2, 3);
			Assert.Throws<NotSquareMatrixException>(() => new CCholesky(a));
			Assert.Throws<NotSquareMatrixException>(() => new CEigen(a));
			Assert.Throws<NotSquareMatrixException>(() => new CSymEigen(a));
		}
	}
}
