/*
 * Raised when a matrix's row and column counts differ; the CCholesky constructor checks this
 * before factoring.
 */
namespace Zenvatra.MatrixLibrary
{
	public class NotSquareMatrixException : MatrixException
	{
		public NotSquareMatrixException(string message) : base(message)
		{
		}
	}
}
