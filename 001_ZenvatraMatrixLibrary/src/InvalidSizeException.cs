using Zenvatra.MatrixLibrary;
using System.Security.Permissions;
namespace Zenvatra.MatrixLibrary
{
    public class InvalidSizeException : Zenvatra.MatrixLibrary.MatrixException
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
