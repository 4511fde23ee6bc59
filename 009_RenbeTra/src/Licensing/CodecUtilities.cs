using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.IO;
using System.Text;
using System.Diagnostics;
using System.Windows.Forms;


namespace Licensing {
    /// <summary>
    /// Static byte, string and text-codec helpers; the instance constructor adds no state.
    /// </summary>
    internal class CodecUtilities {

		internal const char Backtick = '`';
		internal const char Tilde = '~';
		internal const string Bang = "!";
		internal const string TildeBang = "~!";


		/// <summary>
		/// Characters kept by FilterSafeChars; every other character is dropped.
		/// </summary>
		private static readonly string SafeChars = StringTable.ReadString(9830);

		/// <summary>
		/// Index of a character in this string is its 5-bit value, shared by EncodeBase32 and
		/// DecodeBase32, so both must read the same table.
		/// </summary>
		internal static string Base32Alphabet = StringTable.ReadString(9962);
		internal static string PlaceholderToken = StringTable.ReadString(10027);
		internal static string ReplacementToken = StringTable.ReadString(10030);
		

		public CodecUtilities() 
		{
		}


		internal static string NormalizePathSeparators(string path) { 
			return path.Replace('\\', Path.DirectorySeparatorChar); 
		}

		internal static string WildcardToRegex(string pattern) {
		
			StringBuilder f = new StringBuilder(pattern.Length + 8);
			f.Append(StringTable.ReadString(9724));
		
			for(int i=0; i<pattern.Length; i++) {
				switch(pattern[i]) {
					case '*':
						f.Append(StringTable.ReadString(9727));
						break;
					case '?':
						f.Append(StringTable.ReadString(203));
						break;
					case '\\':
						// A backslash escapes the next character literally; a trailing lone
						// backslash is dropped.
						if(i < pattern.Length - 1) f.Append(Regex.Escape(pattern[++i].ToString()));
						break;
					default:
						f.Append(Regex.Escape(pattern[i].ToString()));
						break;
				}
			}
		
			f.Append(StringTable.ReadString(9732));

			return f.ToString();
		}

		internal static bool IsNullOrEmpty(string value) {	
			
			if(value == null) 
				return true;

			return value.Length == 0;
		}

		internal static byte[] CopyBytes(byte[] source) {
			if(source == null)
				return null;

			byte[] rv = new byte[source.Length];
			source.CopyTo(rv, 0);

			return rv;
		}

		internal static bool IsAllZero(byte[] data) {
			if(data == null)
				return true;

			foreach(byte b in data) {
				if(b != 0)
					return false;
			}
		
			return true;
		}

		internal static byte[] TrimTrailingZeros(byte[] source) {
			if(source == null)
				return null;

			int i = source.Length - 1;
			while((i >= 0) && (source[i] == 0))
				--i;

			// An all-zero or empty array gives null, not an empty array.
			if(i == -1)
				return null;

			byte[] rv = new byte[i + 1];
			for(i = 0; i < rv.Length; ++i)
				rv[i] = source[i];

			return rv;
		}

		internal static ViewFlags ReadPackedValueKind(byte[] bytes) {
			uint uv = 0;
			for(int i = 0; (i < 4) && (i < bytes.Length); ++i) 
				uv |= (uint)bytes[i] << (8 * i);
			// The top bit is cleared so the value read as a little-endian uint always casts to a
			// non-negative int; arrays shorter than 4 bytes leave the high bytes zero.
			uv &= 0x7FFFFFFF;

			return (ViewFlags)(int)uv;
		}


		internal static void OpenPathInShell(string path) {
			ProcessStartInfo psi = new ProcessStartInfo(path, string.Empty);
			psi.UseShellExecute = true; psi.Verb = StringTable.ReadString(9735); psi.WindowStyle = ProcessWindowStyle.Maximized;
			Process.Start(psi);
		}

		internal static bool IsNullOrEmpty(Array array) {	
			if(array == null) 
				return true;
			return (array.Length == 0);
		}

		internal static string BytesToGuidString(string value) {
			return BytesToGuidString(value, false);
		}

		/// <summary>
		/// Returns empty for null input or any exception, but null when the hash comes back empty.
		/// </summary>
		internal static string BytesToGuidString(string value, bool reverse) {
			try {
				if(value == null)
					return string.Empty;
		
				byte[] s = CryptoHelper.ComputeHash(value, 32771);
				if(IsNullOrEmpty(s))
					return null;

				if(reverse)
					Array.Reverse(s);

				// The Guid constructor needs exactly 16 bytes; any other length throws and ends in
				// the empty result.
				Guid g = new Guid(s);
				string gv = g.ToString(StringTable.ReadString(9744));
		
				// Inserts a digit 0 to 8 taken from the first hash byte, so the result is no
				// longer a plain GUID string.
				gv = gv.Replace(StringTable.ReadString(8),
					(s[0] % 9).ToString() + StringTable.ReadString(8));
			
				return gv;
			}
			catch(Exception) { }

			return string.Empty;
		}

		internal static string BuildQueryString(string[] names, string[] values) {
			string r = string.Empty;
			StringBuilder f = new StringBuilder();

			try {
				for(int i = 0; i < names.Length; ++i) {
					if(i > 0) f.Append(StringTable.ReadString(9747));

					f.Append(names[i]);
					f.Append(StringTable.ReadString(9750));
					f.Append(UrlEncode(values[i]));
				}
				r = f.ToString();
			}
			catch { r = string.Empty; }

			return r;
		}

		internal static string AppendPathSegment(string basePath, string segment) {
			string c = basePath;
			if(c.EndsWith(StringTable.ReadString(9753)))
				c += segment;
			else
				c = c + StringTable.ReadString(9753) + segment;
			return c;
		}

		internal static string FilterSafeChars(string value) {
			StringBuilder s = new StringBuilder(value.Length);
			foreach(char c in value){
				if(SafeChars.IndexOf(c) != -1)		
					s.Append(c);
			}
			return s.ToString();
		}

		internal static byte[] DecodeBase32(string value) {
			try {
				if((value == null) || (value.Length == 0)) return null;
	
				value = value.Replace(StringTable.ReadString(6715), string.Empty);
				uint Bits = 0; int Offset = 0;
				// Trailing bits that do not fill a whole byte are dropped, e.g. 8 characters give
				// 40 bits and 5 bytes, 7 characters give 35 bits and 4 bytes.
				byte[] DecArray = new byte[(value.Length * 5) / 8];
				int inx = 0;
			
				foreach(char Base32Char in value) {
					int iTmp = Base32Alphabet.IndexOf(Base32Char);
					// An unknown character aborts the whole decode; the catch below turns it into
					// a null result.
					if(iTmp == -1)
						throw new ArgumentException(StringTable.ReadString(9756));

					// Bits are packed least significant first: each character's value lands above
					// the bits still pending from earlier characters.
					Bits |= (uint)(iTmp << Offset);
					Offset += 5;

					if(Offset >= 8) {
						Offset -= 8;
						DecArray[inx++] = (byte)(Bits & 0xFF);
						Bits >>= 8;
					}
				}
				return DecArray;
			}
			catch {
				;
			}
			return null;
		}
		

		internal static void InvertBytes(byte[] buffer) {
			for(int i = 0; i < buffer.Length; ++i)
				buffer[i] = (byte)~buffer[i];
		}
		

		[ComVisible(false)]
		internal static string[] SplitByDelimiters(string value, string[] delimiters) {
			if((delimiters == null) || (delimiters.Length == 0))
				return value.Split(null);

			int[] ax = new int[value.Length];
			int[] vx = new int[value.Length];
			int sa = FindDelimiterIndices(value, delimiters, ref ax, ref vx);
			if(sa == 0) {
				string[] rv = new string[1];
				rv[0] = value;
				return rv;
			}
		
			return SplitAtIndices(value, ax, vx, sa, int.MaxValue);
		}

		internal static int FindDelimiterIndices(string value, string[] delimiters, ref int[] positions, ref int[] lengths) {

			// return: # of matches
		
			int m = 0;
			int ax = positions.Length;
			// Matching stops once positions is full; value.Length slots are enough because every
			// match consumes at least one character.
			for(int i = 0; (i < value.Length) && (m < ax); ++i) {
				// The first delimiter in the array that matches at a position wins, so list longer
				// delimiters before their prefixes.
				for(int j = 0; j < delimiters.Length; ++j) {
					string sm = delimiters[j];
					if(IsNullOrEmpty(sm)) continue;
					int cTest = sm.Length;
					if(value[i] != sm[0]) continue; // first char different? -> no match.
					if(cTest > (value.Length - i)) continue; // delimiter too long?
					// A one-character delimiter already matched on its first character, so the
					// full compare is skipped.
					if((cTest != 1) && (String.CompareOrdinal(value, i, sm, 0, cTest) != 0)) continue;

					// match
					positions[m] = i;
					lengths[m] = cTest;
					++m;
					// skip the matched delimiter
					i += cTest - 1;
					break;
				}
			}

		
			return m;
		}

		internal static string[] SplitAtIndices(string value, int[] positions, int[] lengths, int count, int maxParts) {
			int i0 = 0;
			int inx = 0;
			// maxParts counts parts, so one is subtracted to get the number of cuts; int.MaxValue
			// therefore means no limit.
			maxParts--;

			int HI = (count < maxParts) ?
				count : maxParts;
			int HI2 = HI;
			string[] rv = new string[HI2 + 1];

			// i0 := consumed portion of "value"
			for(int i = 0; (i < HI) && (i0 < value.Length); ++i) {
				rv[inx++] = value.Substring(i0, (positions[i] - i0));
				i0 = positions[i] + ((lengths != null) ? lengths[i] : 1);
			}
		
			// Last part?
			if((i0 < value.Length) && (HI >= 0))
				rv[inx] = value.Substring(i0);
			else
				if(inx == HI2) rv[inx] = string.Empty;

			return rv;
		}

		internal static string EncodeBase32(byte[] data) {
			// to base32: group into 5-bit units. then translate.
			if((data == null) || (data.Length == 0)) return string.Empty;

			string rv = string.Empty;
			uint b = 0;
			uint techn = 0;
			uint c = 0;
			int i = 0;
			int j = 0;

			// Output length is ceil(bits / 5), e.g. 5 bytes give 8 characters and 1 byte gives 2
			// characters; no padding is added.
			while(j < data.Length) {
				b = data[j];
				b >>= i;
				b &= 31;

				techn = 0;
				// When fewer than 5 bits remain in the current byte, the missing high bits come
				// from the low end of the next byte, or zeros past the last byte.
				if(i - 3 > 0) {
					techn = (uint)((j != (data.Length - 1)) ? data[j + 1] : 0);
					techn &= (uint)((1 << (i - 3)) - 1);
					techn <<= 8 - i;
				}

				c = (uint)(b + techn);
				rv = string.Concat(rv, Base32Alphabet[(int)c]);

				i += 5; 
				if(i >= 8) {
					++j; i -= 8;
				}
			}

			return rv;
		}

		internal static string UrlEncode(string value) {
			if(value == null) return null; // in here, NULL means "failure". Empty strings are not considered null, however.
			return UrlEncode(value, Encoding.UTF8);
		}

		internal static string UrlEncode(string value, Encoding encoding) {
			if(value == null) return null; // in here, NULL means "failure". Empty strings are not considered null, however.
			byte[] b = UrlEncodeToBytes(value, encoding);
			return Encoding.ASCII.GetString(b, 0, b.Length);
		}
	

		internal static byte[] UrlEncodeToBytes(string value, Encoding encoding) {
			if(value == null) return null; // in here, NULL means "failure". Empty strings are not considered null, however.
			byte[] b = encoding.GetBytes(value);
			return UrlEncodeBytes(b, 0, b.Length, false);
		}


		/// <summary>
		/// First pass counts spaces and escaped bytes so the output can be sized exactly: each
		/// escaped byte grows by two, a space stays one byte as '+'.
		/// </summary>
		private static byte[] UrlEncodeBytes(byte[] bytes, int offset, int count, bool alwaysCreateNew) {
			int i = 0, j = 0;
			int k;
			for(k = 0; k < count; k++) {
				char c = (char)bytes[offset + k];
				if(c == ' ') {
					++i; continue;
				}
				if(!IsUnreservedChar(c))
					++j;
			}
			// Input that needs no change is returned as the same array, not a copy.
			if(!alwaysCreateNew && i == 0 && j == 0)
				return bytes;
			
			byte[] array = new byte[count + j * 2];
			int num3 = 0;
			for(k = 0; k < count; k++) {
				byte b = bytes[offset + k];				
				char ch2 = (char)b;
				if(IsUnreservedChar(ch2))			
					array[num3++] = b;								
				else if(ch2 == ' ')			
					array[num3++] = 0x2b;							
				else {			
					array[num3++] = 0x25;					
					// Escapes use lowercase hex digits, e.g. byte 0x2F becomes %2f.
					array[num3++] = (byte)ToHexDigit((b >> 4) & 15);					
					array[num3++] = (byte)ToHexDigit(b & 15);
				}
			}
		
			return array;
		}

		internal static char ToHexDigit(int n) {	
			if(n <= 9)
				return (char)(n + 0x30);
		
			return (char)((n - 10) + 0x61);
		}

		internal static bool IsUnreservedChar(char ch) {
			if(!(((ch >= 'a') && (ch <= 'z')) ||
				((ch >= 'A') && (ch <= 'Z')) ||
				((ch >= '0') && (ch <= '9'))))
			switch(ch) {
				case '\'':
				case '(':
				case ')':
				case '*':
				case '-':
				case '.':
				case '!':
				case '_':
					break;
				default:
					return false;
			}
			return true;
		}

		internal static string BytesToHexString(byte[] data) {
			if(data != null) {
				StringBuilder sb = new StringBuilder();
				for(int i = 0; i < data.Length; ++i)
					sb.Append(data[i].ToString(StringTable.ReadString(9825)));
				return sb.ToString();
			}
			return string.Empty;
		}

		internal static byte[] FromHexString(string hex) {
			// An odd-length string drops its last character; non-hex pairs throw from byte.Parse.
			byte[] rv = new byte[hex.Length / 2];
			for(int i= 0; i < rv.Length; ++i)
				rv[i] = byte.Parse(hex.Substring(i * 2, 2), System.Globalization.NumberStyles.HexNumber);
			return rv;
		}

		internal static bool RangesEqual(byte[] first, int firstOffset, byte[] second, int secondOffset, int length) {
			try {
				for(int i = 0; i < length; ++i)
					if(first[firstOffset + i] != second[secondOffset + i]) return(false);
				return(true);
			}
			catch {}
			return false;
		}

		internal static byte[] ConcatArrays(byte[][] arrays) {
			int cn = 0;
			foreach(byte[] sa in arrays)
				cn += sa.Length;
			byte[] v = new byte[cn];
			int ai = 0;
			foreach(byte[] kw in arrays) {
				kw.CopyTo(v, ai);
				ai += kw.Length;
			}
			return v;
		}

		// returns even-numbered bytes
		internal static byte[] TakeEvenBytes(byte[] data) {
			byte[] rv = new byte[data.Length / 2];
			for(int i = 0; i < rv.Length; ++i)
				rv[i] = data[i * 2];
			return rv;
		}

		internal static string ChunkWithSeparator(string value, string separator, int chunkSize) {
			int ptr = 0;
			string rv = String.Empty;
			while(ptr < value.Length) {
				// The last chunk may be shorter than chunkSize; the trailing separator is removed
				// below.
				rv += value.Substring(ptr, Math.Min(chunkSize, (value.Length - ptr))) + separator;
				ptr += chunkSize;
			}
			if(rv.EndsWith(separator))
				rv = rv.Substring(0, rv.Length - separator.Length);
			return rv;
		}

		/// <summary>
		/// offset must lie between 0 and source.Length, or Array.Copy throws.
		/// </summary>
		internal static void SplitBytesAt(byte[] source, out byte[] head, out byte[] tail, int offset) {
			head = new byte[offset];
			Array.Copy(source, 0, head, 0, offset);
			tail = new byte[source.Length - offset];
			Array.Copy(source, offset, tail, 0, tail.Length);
		}

		internal static string RestorePlaceholderToken(string value) {
			// Placeholder and replacement swap in opposite directions here and in
			// ReplaceWithPlaceholder.
			if(value.IndexOf(PlaceholderToken) != -1)
				return value.Replace(PlaceholderToken, ReplacementToken);
			return value;
		}

		internal static string ReplaceWithPlaceholder(string value) {
			return value.Replace(ReplacementToken, PlaceholderToken);
		}

		internal static void InvertByteBuffer(byte[] data) {
			for(int i = 0; i < data.Length; ++i)
				data[i] = (byte)~data[i];
		}
	}
}
