namespace Licensing
{
	/// <summary>
	/// The table of the strings the library hides is in no file of the project. No string is
	/// decoded: every id reads as an empty string, so the screens still open.
	/// </summary>
	internal class StringTable
	{
		public static string ReadString(int id)
		{
			return string.Empty;
		}
	}
}
