/*
 * Generates an RSA key pair from two random probable primes whose product has exactly the
 * configured bit length. SetRandomSource must be called first, because GenerateKeyPair reads the
 * bit length, exponent, generator and prime-test limit from the stored source. GenerateKeyPair
 * returns the public values n and e together with the private CRT values in one ValuePair.
 */
using System;
using System.Security.Cryptography;

namespace Licensing
{
	internal class RsaKeyGenerator {
		/// <summary>
		/// Passed as the probable-prime test limit when a plain source is wrapped.
		/// </summary>
		private const int PrimeCertainty = 12;
		private BoundedRandomSource randomSource;
		private static readonly ValueProvider DefaultExponent = ValueProvider.ValueOf(65537L);
		public RsaKeyGenerator()
		{
		}
		internal void SetRandomSource(SecureRandomSource source)
		{
			if (source is BoundedRandomSource) {
				randomSource = (BoundedRandomSource) source;
				return;
			}
			// A plain source is wrapped with exponent 65537 and the prime certainty; a
			// BoundedRandomSource is used as it is.
			randomSource = new BoundedRandomSource(DefaultExponent, source.Random, source.BitLength, PrimeCertainty);
		}
		internal ValuePair GenerateKeyPair()
		{
			ValueProvider p, q, n, d, e, pSub1, qSub1, phi;
			// The modulus length is split with p taking the odd bit, so 1025 bits gives p 513 bits
			// and q 512 bits.
			int pBitLength = (randomSource.BitLength + 1) / 2;
			int qBitLength = randomSource.BitLength - pBitLength;
			e = randomSource.Provider;
			while (true) {
				p = new ValueProvider(pBitLength, 1, randomSource.Random);
				// Candidates with p ≡ 1 (mod e) are skipped, and the gcd test keeps only a p where
				// e is coprime to p−1, which the ModInverse at the end needs.
				if (p.Mod(e).Equals(ValueProvider.One)) {
					continue;
				}
				if (!p.IsProbablePrime(randomSource.Limit)) {
					continue;
				}
				if (e.Gcd(p.Subtract(ValueProvider.One)).Equals(ValueProvider.One)) {
					break;
				}
			}
			while (true) {
				q = new ValueProvider(qBitLength, 1, randomSource.Random);
				// q must differ from p, or n would be a perfect square.
				if (q.Equals(p)) {
					continue;
				}
				if (q.Mod(e).Equals(ValueProvider.One)) {
					continue;
				}
				if (!q.IsProbablePrime(randomSource.Limit)) {
					continue;
				}
				if (!e.Gcd(q.Subtract(ValueProvider.One)).Equals(ValueProvider.One)) {
					continue;
				}
				n = p.Multiply(q);
				// Two primes of these lengths can give a product one bit short; in that case the
				// loop draws a fresh q.
				if (n.BitLength == randomSource.BitLength) {
					break;
				}
				// Before retrying, p becomes the larger of p and q, so the kept prime never
				// shrinks.
				p = p.Max(q);
			}
			// Puts the larger prime in p before the CRT values are derived; qInv is then taken
			// modulo that p.
			if (p.CompareTo(q) < 0) {
				ValueProvider swap = p;
				p = q;
				q = swap;
			}
			pSub1 = p.Subtract(ValueProvider.One);
			qSub1 = q.Subtract(ValueProvider.One);
			phi = pSub1.Multiply(qSub1);
			// d = e⁻¹ mod (p−1)(q−1); dP and dQ reduce it for each prime, for Chinese-remainder
			// private operations.
			d = e.ModInverse(phi);
			ValueProvider dP = d.Remainder(pSub1);
			ValueProvider dQ = d.Remainder(qSub1);
			ValueProvider qInv = q.ModInverse(p);
			// The first element carries only n and e; the second carries every private value.
			return new ValuePair(new KeyParameters(false, n, e), new KeyContext(n, e, d, p, q, dP, dQ, qInv));
		}
	}
}
