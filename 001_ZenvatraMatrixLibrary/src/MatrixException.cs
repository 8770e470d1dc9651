namespace Zenvatra.MatrixLibrary 
{ 
	using System; 

	/// <summary>
	/// Derives from ApplicationException; catch this type to separate matrix operation failures
	/// from other errors.
	/// </summary>
	public class MatrixException : ApplicationException 
	{ 
		/// <summary> 
		/// Creates a new instance of MatrixException
		/// </summary> 
		public MatrixException(string message, Exception innerException) : base(message, innerException) {} 

		/// <summary> 
		/// Creates a new instance of MatrixException 
		/// </summary> 
		public MatrixException(string message) : base(message) {} 

		/// <summary> 
		/// Creates a new instance of MatrixException 
		/// </summary> 
		public MatrixException() {} 
	} 
}
