namespace Licensing
{
    /// <summary>Theme part names CustomDrawManager reads.</summary>
    internal partial class LayoutCodes
    {
        public static ThemeRenderer ScrollBar { get { return Entry1; } }
    }
}
