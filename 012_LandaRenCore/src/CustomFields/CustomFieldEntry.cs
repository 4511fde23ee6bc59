/*
 * Holds one custom field's definition together with the value saved for it, with one slot per
 * value kind, so only the slot that matches FieldType is expected to be used. SetFieldType turns a
 * one-letter type code into a FieldTypeEnum value.
 */
using System;

namespace LandaRen.Core.CustomFields
{
    /// <summary>
    /// Marked serializable, so every property type here must also be serializable for the object to
    /// be serialized.
    /// </summary>
    [Serializable]
    public class CustomFieldEntry
    {
        public FieldTypeEnum FieldType { get; set; }
        public int FieldID { get; set; }
        public string Label { get; set; }

        public string DefaultValue { get; set; }
        public bool IsRequired { get; set; }
        public string RecordType { get; set; }

        // Saved Values
        public bool? SavedBoolValue { get; set;}
        public string SavedTextValue { get; set; }
        public double? SavedNumberValue { get; set; }
        public string SavedDropDownValue { get; set; }
        public DateTime? SavedDateValue { get; set; }
        public bool IsFieldBlank { get; set; }

        /// <summary>
        /// Codes are case-sensitive, and "A" means DateTime while "D" means Date only. An unknown
        /// or null code matches no case, so FieldType keeps its previous value, which is the enum's
        /// default on a new object.
        /// </summary>
        public void SetFieldType(string type)
        {
            switch (type)
            {
                case "S": 		// Dropdown list
                    FieldType = FieldTypeEnum.Dropdown;
                    break;
                case "B": 		// Boolean
                    FieldType = FieldTypeEnum.Boolean;
                    break;
                case "T": 		// Text
                    FieldType = FieldTypeEnum.Text;
                    break;
                case "A": 		// DateTime
                    FieldType = FieldTypeEnum.DateTime;
                    break;
                case "D": 		// Date
                    FieldType = FieldTypeEnum.Date;
                    break;
                case "N": 		// Number
                    FieldType = FieldTypeEnum.Number;
                    break;
            }
        }
    }
}
