using System.Collections;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Named resources of the library: the names of its fields and packs, the text the month
	/// field is measured with and the parts of the degree format.
	/// </summary>
	internal class Resource
	{
		private static readonly Hashtable strings = new Hashtable();

		static Resource()
		{
			strings["StaticField_StaticFieldName"] = "Static";
			strings["ExtremityButtonPack_FieldPackName"] = "ExtremityButtons";
			strings["SecondField_FieldName"] = "Second";
			strings["MonthField_FieldName"] = "Month";
			strings["DateTime_DefaultMonthText"] = "00";
			strings["LatLongDegreeField_FieldName"] = "Degree";
			strings["LatLongDegree_0BeforeBegin"] = "{0:";
			strings["LatLongDegree_0BeforeEnd"] = "}";
			strings["ValueRange"] = "Value out of range";
		}

		public static string GetString(string name)
		{
			return (string)strings[name];
		}
	}

	internal class StringsRes
	{
		public static string ValueRange
		{
			get { return Resource.GetString("ValueRange"); }
		}
	}
}
