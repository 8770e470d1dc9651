/*
 * Exception for a disallowed matrix size, such as rows or columns below 1.
 */
namespace Zenvatra.MatrixLibrary
{
    public class InvalidSizeException : MatrixException
    {
        public InvalidSizeException()
            : base("Invalid size.")
        {
        }

        public InvalidSizeException(string message)
            : base(message)
        {
        }
    }
}
