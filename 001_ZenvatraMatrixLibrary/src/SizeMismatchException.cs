/*
 * Signals matrix sizes that do not match, carrying either a fixed default message or one the
 * caller supplies.
 */
namespace Zenvatra.MatrixLibrary
{
	public class SizeMismatchException : MatrixException
	{
		public SizeMismatchException() : base("The sizes do not match.")
		{
		}

		public SizeMismatchException(string message) : base(message)
		{
		}
	}
}
