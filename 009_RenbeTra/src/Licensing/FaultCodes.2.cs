namespace Licensing
{
    /// <summary>Theme part names CustomDrawManager reads.</summary>
    internal partial class FaultCodes
    {
        public static ThemeRenderer PushButton { get { return Entry1; } }
        public static ThemeRenderer CheckBox { get { return Entry3; } }
    }
}
