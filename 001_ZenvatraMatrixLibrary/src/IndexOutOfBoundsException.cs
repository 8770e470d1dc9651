/*
 * Exception for a row, column or element index outside a matrix or result.
 */
namespace Zenvatra.MatrixLibrary
{
    public class IndexOutOfBoundsException : MatrixException
    {
        public IndexOutOfBoundsException()
            : base("Index out of bounds.")
        {
        }

        public IndexOutOfBoundsException(string message)
            : base(message)
        {
        }
    }
}
