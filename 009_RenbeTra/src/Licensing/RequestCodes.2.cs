namespace Licensing
{
    /// <summary>Theme part names CustomDrawManager reads.</summary>
    internal partial class RequestCodes
    {
        public static ThemeRenderer Edit { get { return Entry1; } }
    }
}
