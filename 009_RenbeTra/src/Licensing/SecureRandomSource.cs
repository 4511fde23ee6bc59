/*
 * Pairs a cryptographic random generator with a requested bit length. A null generator or a length
 * below 1 is rejected at construction, and both values are then read-only.
 */
using System;
using System.Security.Cryptography;

namespace Licensing
{
	internal class SecureRandomSource {
		private RNGCryptoServiceProvider random;
		private int bitLength;
		internal SecureRandomSource(RNGCryptoServiceProvider random, int bitLength)
		{
			if (random == null) {
				throw new ArgumentNullException(StringTable.ReadString(10187));
			}
			if (bitLength < 1) {
				throw new ArgumentException(StringTable.ReadString(10200), StringTable.ReadString(10267));
			}
			this.random = random;
			this.bitLength = bitLength;
		}
		internal RNGCryptoServiceProvider Random
		{
			get
			{
				return random;
			}
		}
		internal int BitLength
		{
			get
			{
				return bitLength;
			}
		}
	}
}
