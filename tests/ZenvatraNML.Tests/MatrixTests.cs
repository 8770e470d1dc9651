using System;
using System.ComponentModel;
using Xunit;
using Zenvatra.MatrixLibrary;

namespace ZenvatraNML.Tests
{
	public class MatrixTests
	{
		static Matrix M(double[,] values) => new Matrix(values);

		[Fact]
		public void LicenceCheckerRefuses()
		{
			Assert.Throws<LicenseException>(() => new Vector(new double[] { 1, 2 }));
			Assert.Throws<LicenseException>(() => new Vector(3, 1.0));
			Assert.Throws<LicenseException>(() => Licensing.MaxSize);
			Assert.Throws<LicenseException>(() => Licensing.User);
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
			Assert.Equal(new double[,] { { 19, 22 }, { 43, 50 } }, (a * b).ToArray());
			Assert.Equal(new double[,] { { 2, 4 }, { 6, 8 } }, (2.0 * a).ToArray());
			Assert.Equal(new double[,] { { -1, -2 }, { -3, -4 } }, (-a).ToArray());
			Assert.Equal(new double[,] { { 9 }, { 19 } }, (a * a.Diagonal()).ToArray());
			Assert.True(a == new Matrix(a) && a != b);
		}
	}
}
