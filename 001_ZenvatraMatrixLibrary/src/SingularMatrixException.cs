/*
 * Exception for a matrix that cannot be inverted, as thrown by CLU.Inverse.
 */
namespace Zenvatra.MatrixLibrary
{
    public class SingularMatrixException : MatrixException
    {
        public SingularMatrixException()
            : base("The matrix is singular.")
        {
        }

        public SingularMatrixException(string message)
            : base(message)
        {
        }
    }
}
