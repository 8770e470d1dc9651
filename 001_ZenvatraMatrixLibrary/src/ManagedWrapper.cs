using System;

namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Summary description for ManagedWrapper.
	/// It's the class used to initialize and terminate unmanaged
	/// variables by wrapping the call to
	/// 
	/// __crt_dll_initialize
	/// 
	/// and
	/// 
	/// __crt_dll_terminate
	/// 
	/// This class is just visible inside the managed library.
	/// </summary>
	internal class ManagedWrapper
	{
		/// <summary>
		/// Returns 0 on success. On failure it returns 1 and writes the exception to the console
		/// instead of rethrowing.
		/// </summary>
		public static int MInitialize()
		{
			int retval = 0;
			try 
			{
				Module.__crt_dll_initialize();
			} 
			catch(Exception e) 
			{
				Console.WriteLine(e);
				retval = 1;
			}
			return retval;
		}

		/// <summary>
		/// Returns 0 on success. On failure it returns 1 and only writes the exception to the
		/// console.
		/// </summary>
		public static int MTerminate()
		{
			int retval = 0;
			try 
			{
				Module.__crt_dll_terminate();
			} 
			catch(Exception e) 
			{
				Console.WriteLine(e);
				retval = 1;
			}
			return retval;
		}
	}
}
