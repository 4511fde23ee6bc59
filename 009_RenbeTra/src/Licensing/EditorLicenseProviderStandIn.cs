// Stand-in for the licence engine's EditorLicenseProvider (LicenseManager.cs stays out of the
// build, see README): a provider that never grants a licence.
using System;
using System.ComponentModel;

namespace Licensing
{
	internal class EditorLicenseProvider : LicenseProvider
	{
		public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
		{
			if (allowExceptions)
				throw new LicenseException(type, instance);
			return null;
		}
	}
}
