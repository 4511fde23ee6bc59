/*
 * Kinds of field value, from Text = 0 through Number = 4.
 */
namespace LandaRen.TraceVoice.Lib{
    public enum FieldTypeEnum{
        Text = 0,
        Date = 1,
        Boolean = 2,
        Dropdown = 3,
        Number = 4
    }
}
