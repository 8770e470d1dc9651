// Stand-in for the Xheo.Licensing licence checker, which cannot be had here.
// It is a licence checker that cannot be reached, so it ALWAYS refuses: no key, setting or
// hook makes it accept. Only the members that Zenvatra.MatrixLibrary.Licensing calls exist.
using System;
using System.ComponentModel;

namespace Xheo.Licensing
{
	/// <summary>
	/// Licence provider that grants no licence.
	/// </summary>
	public class ExtendedLicenseProvider : LicenseProvider
	{
		public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
		{
			if (allowExceptions)
				throw new LicenseException(type, instance, "No valid license for " + type.FullName + " was found: the licence checker cannot be reached.");
			return null;
		}
	}

	/// <summary>
	/// The licence type the provider would hand out; it is never created here.
	/// </summary>
	public class ExtendedLicense : License
	{
		private ExtendedLicense() { }

		public override string LicenseKey { get { return null; } }
		public string Type { get { return null; } }
		public bool IsEmbedded { get { return false; } }
		public string User { get { return null; } }
		public string Organization { get { return null; } }

		public override void Dispose() { }
	}
}
