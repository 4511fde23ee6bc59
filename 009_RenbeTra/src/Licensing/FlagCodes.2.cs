namespace Licensing
{
    /// <summary>Theme part names CustomDrawManager reads.</summary>
    internal partial class FlagCodes
    {
        public static ThemeRenderer SpinUp { get { return Entry1; } }
        public static ThemeRenderer SpinDown { get { return Entry2; } }
    }
}
