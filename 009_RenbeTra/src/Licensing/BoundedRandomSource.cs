/*
 * Extends SecureRandomSource with a ValueProvider and an int limit. Both are fixed at construction
 * and exposed read-only, while the generator and count go to the base constructor.
 */
using System.Security.Cryptography;

namespace Licensing
{
	internal class BoundedRandomSource : SecureRandomSource
	{
		private readonly ValueProvider provider;
		private readonly int limit;

		internal BoundedRandomSource(ValueProvider provider, RNGCryptoServiceProvider generator, int count, int limit) : base(generator, count)
		{
			this.provider = provider;
			this.limit = limit;
		}

		internal ValueProvider Provider
		{
			get
			{
				return provider;
			}
		}

		internal int Limit
		{
			get
			{
				return limit;
			}
		}
	}
}
