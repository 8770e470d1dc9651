// A short example of the matrix library: determinant, inverse, LU and SVD of a small matrix.
using System;
using Zenvatra.MatrixLibrary;

class Program
{
	static void Print(string name, Matrix m)
	{
		Console.WriteLine(name + ":");
		for (int row = 0; row < m.Rows; row++)
		{
			for (int col = 0; col < m.Cols; col++) Console.Write("{0,10:F4}", m[row, col]);
			Console.WriteLine();
		}
	}

	static void Main()
	{
		// The array converts to a Matrix implicitly. A has determinant -20, so it is invertible.
		Matrix a = new double[,] { { 4, 3, 2 }, { 6, 3, 1 }, { 2, 5, 9 } };
		Print("A", a);
		Console.WriteLine("det(A) = {0:F4}", a.Determinant());
		Print("inverse of A", a.Inverse());
		// Prints the identity up to rounding, so tiny residues may show as -0.0000.
		Print("A * inverse of A", a * a.Inverse());

		LU lu = new LU(a);
		Print("LU: P", lu.P);
		Print("LU: L", lu.L);
		Print("LU: U", lu.U);

		SVD svd = new SVD(a);
		Console.WriteLine("SVD: singular values = " + string.Join(", ", Array.ConvertAll(svd.SingularValues.ToArray(), s => s.ToString("F4"))));
		// The product of the three factors prints A again up to rounding.
		Print("SVD: U * S * VH", svd.U * svd.S * svd.VH);
	}
}
