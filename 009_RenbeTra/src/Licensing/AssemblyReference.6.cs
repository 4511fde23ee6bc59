/*
 * Checks license key format, answers feature and flag queries from a loaded license, and asks a
 * license server about activation, trial and status. Most queries first call LoadLicense, then
 * read state such as Provider, Salt, Flags, LicenseKey and Payload. Each server call builds
 * parallel name and value arrays, posts them with PostRequest, then decrypts and parses the reply;
 * any exception is swallowed and the method returns its default. A registry marker named from the
 * license key, under ClassesRoot or else CurrentUser, gates access to stored data. That data is
 * exported as a checksum-prefixed Base32 code, and VerifyAndStore checks incoming codes the same
 * way.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;
using Microsoft.Win32;

namespace Licensing
{
	internal partial class AssemblyReference
	{
        /// <summary>
        /// A key passes only when it is non-null, exactly FormatVersion characters long, and
        /// decodable by DecodeBase32; the decoded bytes themselves are not inspected.
        /// </summary>
        internal static bool IsValidKey(string key)
        {
            if (key == null)
                return false;
            if (!key.Length.Equals(FormatVersion))
                return false;
            byte[] decoded = CodecUtilities.DecodeBase32(key);
            if (decoded == null)
                return false;
            return true;
        }


        public static bool ValidateKey(string key)
        { return IsValidKey(key); }

        [MethodImplAttribute(MethodImplOptions.PreserveSig)]
        public bool CheckFlags(ViewFlags flags, bool orHigher)
        {
            // LoadLicense is skipped once IsFrozen is set; a failed load reports false.
            if (!IsFrozen && !LoadLicense())
                return false;
            if (Provider == 0)
                return false;
            // Any shared bit passes; with orHigher a numerically larger Provider also passes, e.g.
            // Provider 4 against flags 2 fails the bit test but passes with orHigher.
            return (Provider & flags) != 0 || (orHigher && Provider > flags);
        }

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public bool IsFeatureEnabled(int feature)
		{ return IsFeatureEnabled(feature, false); }

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public bool IsFeatureEnabled(int feature, bool orHigher)
		{
			if (!IsFrozen && !LoadLicense())
				return false;
			if (Salt == null)
				return false;
			try
			{
				// Feature numbers are 1-based: feature 10 becomes 9, giving byte 1, bit 1 of Salt.
				// Negative indexes that throw land in the empty catch and give false.
				feature--;
				int byteIndex = feature / 8;
				int bitIndex = feature % 8;
				if (byteIndex >= Salt.Length)
					return false;
				bool isSet = (Salt[byteIndex] & (1 << bitIndex)) > 0;
				if (isSet)
					return isSet;
				if (orHigher)
				{
					int mask = (1 << bitIndex);
					// The feature's own bit is clear here, so a byte value above its mask means a
					// higher bit in the same byte is set; after that, any nonzero later byte
					// counts as higher.
					if (Salt[byteIndex] > mask)
						return true;
					for (int i = byteIndex + 1; i < Salt.Length; i++)
						if (Salt[i] != 0)
							return true;
				}
			}
			catch { }
			return false;
		}

		private void InitRegistryName()
		{ if (cachedKey == null) cachedKey = CodecUtilities.BytesToGuidString(this.LicenseKey, true); }

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public bool Activate2(string edition, string owner)
		{
			// A null edition throws, while a null owner is sent as empty. A non-empty decrypted
			// reply is stored as LicensedTo and counts as success; network or decrypt exceptions
			// give false.
			if (edition == null)
				throw new ArgumentNullException(StringTable.ReadString(8843));
			if (owner == null)
				owner = string.Empty;
			bool r = false;
			try
			{
				string[] names = { StringTable.ReadString(8843), StringTable.ReadString(8160), StringTable.ReadString(7947), StringTable.ReadString(7982) };

				string[] values = { Encrypt(edition), Encrypt(owner), GetMachineIdentifier(), MachineKey };
				string response = PostRequest(StringTable.ReadString(8866), names, values);
				response = Decrypt(response);
				if (response != null && response.Length > 0)
				{
					LicensedTo = response;
					r = true;
				}
			}
			catch { }
			return r;
		}

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public string EncodeBase64(byte[] data)
		{ return Convert.ToBase64String(data); }

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public byte[] DecodeBase64(string text)
		{ return Convert.FromBase64String(text); }

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public string BytesToText(byte[] data)
		{ return CodecUtilities.EncodeBase32(data); }

		[MethodImplAttribute(MethodImplOptions.PreserveSig)]
		public byte[] TextToBytes(string text)
		{ return CodecUtilities.DecodeBase32(text); }

		/// <summary>
		/// Converts Base64 input to Base32 text and returns null when the input is malformed.
		/// </summary>
		public string DecodeText(string base64)
		{
			string str = null;
			try
			{
				byte[] bytes = Convert.FromBase64String(base64);
				if (bytes != null)
				{
					str = CodecUtilities.EncodeBase32(bytes);
				}
			}
			catch { }
			return str;
		}

		/// <summary>
		/// Reverse of DecodeText: Base32 in, Base64 out, null on failure.
		/// </summary>
		public string EncodeText(string base32)
		{
			string str = null;
			try
			{
				byte[] bytes = CodecUtilities.DecodeBase32(base32);
				if (bytes != null)
				{
					str = Convert.ToBase64String(bytes);
				}
			}
			catch { }
			return str;
		}

		[ComVisible(false)]
		public Hashtable LoadProperties(string separator)
		{
			bool loaded = LoadLicense();
			// Owner2 is parsed whether or not LoadLicense succeeded.
			return ParseProperties(Owner2, separator);
		}

		/// <summary>
		/// Null or empty text gives an empty table; null is returned only if parsing throws.
		/// </summary>
		public static Hashtable ParseProperties(string text, string separator)
		{
			try
			{
				Hashtable properties = new Hashtable();
				if (CodecUtilities.IsNullOrEmpty(text))
					return properties;
				string[] pairs = CodecUtilities.SplitByDelimiters(text, new string[] { separator });
				foreach (string pair in pairs)
				{
					string[] parts = pair.Split(new char[] { '=' });
					// Only pieces with exactly one '=' are kept, so "a=b=c" and "flag" are
					// dropped. A repeated key overwrites the earlier value, e.g. "a=1;a=2" with
					// ";" yields a=2.
					if (parts.Length == 2)
					{
						properties[parts[0]] = parts[1];
					}
				}
				return properties;
			}
			catch { }
			return null;
		}

		public void Refresh()
		{
			LoadLicense();
			// After reloading, time-limited licenses have their usage limits reset.
			if ((Flags & LicenseFlags.TimeLimited) != 0)
				Limits.Reset();
		}

		public bool IsServiceActive()
		{
			bool loaded = LoadLicense();
			// Only time-limited licenses can report true here, via Limits.IsClockRolledBack.
			if ((Flags & LicenseFlags.TimeLimited) != 0)
				return Limits.IsClockRolledBack;
			return false;
		}

		public bool IsEnabledOnServer()
		{
			// Defaults to true, so an unreachable server, an empty reply or an unparsable reply
			// all leave the license enabled.
			bool result = true;
			try
			{
				string[] names = { StringTable.ReadString(7924), StringTable.ReadString(7982) };
				string[] values = { Encrypt(LicenseKey), MachineKey };
				string s = PostRequest(StringTable.ReadString(8909), names, values);
				if (CodecUtilities.IsNullOrEmpty(s))
					return result;
				s = Decrypt(s);
				if (!CodecUtilities.IsNullOrEmpty(s))
					result = bool.Parse(s);
			}
			catch { }
			return result;
		}

		public int GetTrialDaysLeft()
		{
			// int.MaxValue is returned whenever no usable number comes back.
			int result = int.MaxValue;
			try
			{
				string[] names = { StringTable.ReadString(7924), StringTable.ReadString(7947), StringTable.ReadString(7982) };
				string[] values = { Encrypt(LicenseKey), Convert.ToBase64String(GetMachineFingerprint()), MachineKey };
				string s = PostRequest(StringTable.ReadString(8944), names, values);
				if (CodecUtilities.IsNullOrEmpty(s))
					return result;
				s = Decrypt(s);
				if (CodecUtilities.IsNullOrEmpty(s))
					return result;
				result = int.Parse(s);
			}
			catch { }
			return result;
		}

		public bool IsTrialOnServer()
		{
			// Defaults to false on any failure.
			bool result = false;
			try
			{
				string[] names = { StringTable.ReadString(7924), StringTable.ReadString(7947), StringTable.ReadString(7982) };
				string[] values = { Encrypt(LicenseKey), Convert.ToBase64String(GetMachineFingerprint()), MachineKey };
				string s = PostRequest(StringTable.ReadString(8995), names, values);
				if (CodecUtilities.IsNullOrEmpty(s))
					return result;
				s = Decrypt(s);
				if (!CodecUtilities.IsNullOrEmpty(s))
					result = bool.Parse(s);
			}
			catch { }
			return result;
		}

		public string GetLicenseDataIfValid()
		{
			bool result = false;
			try
			{
				LoadLicense();
				// The registry marker must be creatable before the server is asked. Stored data is
				// returned only when the decrypted reply parses as true; an empty reply gives
				// null.
				if (CreateRegistryEntry())
				{
					string[] names = { StringTable.ReadString(7924), StringTable.ReadString(7947), StringTable.ReadString(7982) };
					string[] values = { Encrypt(LicenseKey), Convert.ToBase64String(GetMachineFingerprint()), MachineKey };
					string s = PostRequest(StringTable.ReadString(8126), names, values);
					if (CodecUtilities.IsNullOrEmpty(s))
						return null;
					s = Decrypt(s);
					if (CodecUtilities.IsNullOrEmpty(s))
						return null;
					result = bool.Parse(s);
				}
			}
			catch { }
			if (result)
				return DecryptStoredData();
			return null;
		}

		public string GetStoredLicenseData()
		{
			try
			{
				bool loaded = LoadLicense();
				if (CreateRegistryEntry())
					return DecryptStoredData();
			}
			catch { }
			return null;
		}

		internal string DecryptStoredData()
		{
			try
			{
				// The checksum is the even-indexed bytes of a hash over cachedPayload and Payload.
				// It is placed in front of the payload, then the result is Base32-encoded and
				// split into groups of 5 characters.
				byte[][] hashInput = { cachedPayload, Payload };
				byte[] hash = CryptoHelper.ComputeHash(hashInput, 32771u);
				hash = CodecUtilities.TakeEvenBytes(hash);
				byte[][] parts = { hash, cachedPayload };
				byte[] combined = CodecUtilities.ConcatArrays(parts);
				string text = CodecUtilities.EncodeBase32(combined);
				text = CodecUtilities.ChunkWithSeparator(text, StringTable.ReadString(6715), 5);
				return text;
			}
			catch { }
			return null;
		}

		internal bool VerifyAndStore(string code)
		{
			try
			{
				byte[] decoded = CodecUtilities.DecodeBase32(code);
				// The first 8 decoded bytes are the checksum, so this layout must match
				// DecryptStoredData. Codes that decode to fewer than 8 bytes throw and return
				// false.
				byte[] checksum = new byte[8];
				Buffer.BlockCopy(decoded, 0, checksum, 0, checksum.Length);
				byte[] data = new byte[decoded.Length - checksum.Length];
				Buffer.BlockCopy(decoded, checksum.Length, data, 0, data.Length);
				byte[][] hashInput = { data, Payload };
				byte[] hash = CryptoHelper.ComputeHash(hashInput, 32771u);
				hash = CodecUtilities.TakeEvenBytes(hash);
				// The hash uses the same algorithm id and Payload as DecryptStoredData, so a code
				// only verifies against the license that produced it.
				if (!CodecUtilities.RangesEqual(checksum, 0, hash, 0, checksum.Length))
					return false;
				// On a match the payload is applied, LicenseKey is cleared and the source is
				// recorded as an activation code.
				ApplyLicenseData(data);
				LicenseKey = string.Empty;
				Source = Licensing.CheckFlags.ActivationCode;
				Status2 = ConnectionState.Closed;
				return true;
			}
			catch { }
			return false;
		}

		internal bool HasRegistryEntry()
		{
			InitRegistryName();
			RegistryKey key = null;
			try
			{
				// ClassesRoot is tried first and CurrentUser second; errors from either are
				// swallowed.
				key = Registry.ClassesRoot.OpenSubKey(StringTable.ReadString(9032) + cachedKey);
				if (key != null)
				{
					key.Close();
					return true;
				}
			}
			catch { }
			try
			{
				key = Registry.CurrentUser.OpenSubKey(StringTable.ReadString(9045) + cachedKey);
				if (key != null)
				{
					key.Close();
					return true;
				}
			}
			catch { }
			return false;
		}

		internal bool CreateRegistryEntry()
		{
			InitRegistryName();
			RegistryKey key = null;
			try
			{
				// Creation falls back to CurrentUser when ClassesRoot cannot be written.
				key = Registry.ClassesRoot.CreateSubKey(StringTable.ReadString(9032) + cachedKey);
				if (key != null)
				{
					key.Close();
					return true;
				}
			}
			catch { }
			try
			{
				key = Registry.CurrentUser.CreateSubKey(StringTable.ReadString(9045) + cachedKey);
				if (key != null)
				{
					key.Close();
					return true;
				}
			}
			catch { }
			return false;
		}

		public bool RemoveRegistryEntry()
        {
			InitRegistryName();
			bool result1, result2 = false;
			try
			{
				// Passing false means a missing key does not throw. The method reports true if
				// either delete completed without an exception.
				Registry.ClassesRoot.DeleteSubKey(StringTable.ReadString(9032) + cachedKey, false);
				result1 = true;
			}
			catch { result1 = false; }
			try
			{
				Registry.CurrentUser.DeleteSubKey(StringTable.ReadString(9045) + cachedKey, false);
				result2 = true;
			}
			catch { result2 = false; }
			if (!result1) return result2;
			return true;
        }

		public Exception GetServerError()
		{
			Exception result = null;
			try
			{
				string[] names = { StringTable.ReadString(7982) };
				string[] values = { MachineKey };
				string s = PostRequest(StringTable.ReadString(9092), names, values);
				if (CodecUtilities.IsNullOrEmpty(s))
					result = new Exception(StringTable.ReadString(9129));
				// One reply value maps to a generic error and another to null (no error); any
				// other reply becomes the exception message. Exceptions are returned, not thrown.
				if (s == StringTable.ReadString(9156))
					result = new Exception(StringTable.ReadString(9129));
				else if (s == StringTable.ReadString(9167))
					result = null;
				else
					result = new Exception(s);
			}
			catch (Exception e) { result = e; }
			return result;
		}

		public bool CheckServerApproval()
		{
			try
			{
				string[] names = { StringTable.ReadString(7924), StringTable.ReadString(7947), StringTable.ReadString(7982) };
				string[] values = { Encrypt(LicenseKey), Convert.ToBase64String(GetMachineFingerprint()), MachineKey };
				// Same request shape as CheckServerStatus but a different endpoint; returns false
				// unless the decrypted reply parses as true.
				string s = PostRequest(StringTable.ReadString(9176), names, values);
				if (!CodecUtilities.IsNullOrEmpty(s))
				{
					s = Decrypt(s);
					if (!CodecUtilities.IsNullOrEmpty(s))
						return bool.Parse(s);
				}
			}
			catch { }
			return false;
		}

		public bool CheckServerStatus()
		{
			try
			{
				string[] names = { StringTable.ReadString(7924), StringTable.ReadString(7947), StringTable.ReadString(7982) };
				string[] values = { Encrypt(LicenseKey), Convert.ToBase64String(GetMachineFingerprint()), MachineKey };
				string s = PostRequest(StringTable.ReadString(9203), names, values);
				if (!CodecUtilities.IsNullOrEmpty(s))
				{
					s = Decrypt(s);
					if (!CodecUtilities.IsNullOrEmpty(s))
						return bool.Parse(s);
				}
			}
			catch { }
			return false;
		}
	}
}
