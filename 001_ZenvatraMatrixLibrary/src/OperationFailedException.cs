namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// OperationFailedException is  thrown when an operation on a matrix fails.
	/// </summary>
	public class OperationFailedException : MatrixException
	{
		/// <summary>
		/// The message is passed to MatrixException unchanged.
		/// </summary>
		public OperationFailedException(string message) : base(message)
		{
		}
	}
}
