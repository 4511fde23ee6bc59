namespace Licensing
{
    /// <summary>Theme part names CustomDrawManager reads.</summary>
    internal partial class StatusCodes
    {
        public static ThemeRenderer ComboBox { get { return Entry1; } }
    }
}
