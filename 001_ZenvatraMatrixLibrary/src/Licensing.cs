/*
 * Checks the license through the provider declared on the class, keeps the validated license in
 * static fields, and from its type derives the trial flag and the size limit shared by the static
 * properties.
 */
using System;

using Xheo.Licensing;

namespace Zenvatra.MatrixLibrary
{
	/// <summary>
	/// Summary description for Licensing.
	/// </summary>
	[System.ComponentModel.LicenseProvider(typeof(Xheo.Licensing.ExtendedLicenseProvider))]
	public sealed class Licensing
	{
		/// <summary>
		/// Once set to the fixed marker, the native runtime is not initialized again.
		/// </summary>
		private static int _init = 0;
		private static ExtendedLicense _xL = null;
		private static bool _IsTrial = false;

		private static ExtendedLicense ExtendedLicense
		{
			get 
			{
				// Any constructor failure throws out of this getter.
				if (_xL == null)
					new Licensing();

				return _xL;
			}
		}

		public Licensing()
		{
		    if (_init != 1573)
			{
				ManagedWrapper.MInitialize();
				_init = 1573;
			}

			// Validate throws LicenseException when no valid license is found.
			_xL = (ExtendedLicense)System.ComponentModel.LicenseManager.Validate(typeof(Licensing),this);  							

			_IsTrial = (string.Compare(_xL.Type,"TRIAL") == 0);

			// A commercial license is accepted only when embedded; otherwise it is disposed and
			// cleared before throwing.
			if ((string.Compare(_xL.Type,"COMMERCIAL") == 0) && !_xL.IsEmbedded)
			{
				_xL.Dispose();
				_xL = null;
				throw new System.ComponentModel.LicenseException(typeof(Licensing),this,"This is a commercial license and this type of license can be used as an embedded resource in the executable. Please use the 'Embed License Utility' to help you do this.");
			}
		}

		public static int MaxSize
		{
			get 
			{
				if (_xL == null)
					new Licensing();

				// A trial gives 2147483647 - 2147483641 = 6; any other type gives int.MaxValue.
				return int.MaxValue - (_IsTrial ? 2147483641 : 0);
			}
		}

		public static bool IsTrial
		{
			get { return _IsTrial; }
		}

		public static string User
		{
			get { return Licensing.ExtendedLicense.User; }
		}

		public static string Organization
		{
			get { return Licensing.ExtendedLicense.Organization; }
		}

		public static string LicenseType
		{
			get { return Licensing.ExtendedLicense.Type; }
		}
	}
}
