/*
 * Checks that the executing assembly still has a valid strong-name signature and, when a stored
 * token is present, the expected public key token. If either check fails, it throws an exception
 * whose message names the assembly. Any error raised while checking, including a token mismatch,
 * is caught and counts as failure.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Resources;
using System.IO.Compression;

namespace Licensing
{
	/// <summary>
	/// Verifies the strong name signature of the executing assembly.
	/// </summary>
	internal class StrongNameVerifier
	{
		[DllImport("mscoree.dll", EntryPoint="StrongNameSignatureVerificationEx", CharSet=CharSet.Unicode)]
		internal static extern bool
			StrongNameSignatureVerificationEx (
			string filePath,
			[MarshalAs(UnmanagedType.U1)] bool forceVerification,
			[MarshalAs(UnmanagedType.U1)] ref bool wasVerified);

		internal static void VerifySignature()
		{
			bool

				passFlag = false;

			try
			{
				string	token		= StringTable.ReadString(0x38AE);
				if(token != null && token.Length > 0)
				{
					byte[]	strongname	= Convert.FromBase64String(token);
					if(strongname != null)
					{
						byte[]	thistoken	= Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken();

						// Bytes are compared one by one over the length of the stored token; a
						// mismatch throws into the catch below and leaves passFlag false.
						for(int i = 0; i < strongname.Length; i++)
							if(strongname[i] != thistoken[i])
								throw new Exception();
					}
				}
                bool

				orgflag	= false,

				stat	= StrongNameSignatureVerificationEx(	Assembly.GetExecutingAssembly().Location,
													true,
													ref orgflag);

                // The check passes only when the API returns true and also reports that it
                // actually verified the file.
                passFlag = (orgflag == false)	?	false	:	stat;
			}
			catch
			{
			}

            if (passFlag == false)
			{
				string error =	StringTable.ReadString(0x38C7) +
								Assembly.GetExecutingAssembly().GetName().Name +
                                StringTable.ReadString(0x391A);

				throw new Exception(error);
			}
		}
	}

}
