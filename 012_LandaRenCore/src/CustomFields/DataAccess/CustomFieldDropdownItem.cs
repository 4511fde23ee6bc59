/*
 * Holds one selectable dropdown value together with its field's id.
 */
namespace LandaRen.Core.CustomFields.DataAccess
{
	public class CustomFieldDropdownItem
	{
		public int FieldID {
			get;
			set;
		}

		public string SelectValue {
			get;
			set;
		}
	}
}
