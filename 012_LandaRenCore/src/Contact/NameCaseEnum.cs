/*
 * The CaseEnum choices plus a fourth member, Original; values are implicit, 0 to 3.
 */
namespace LandaRen.Core.Contact
{
    public enum NameCaseEnum
    {
        Lower,
        Upper,
        Mixed,
        Original
    }
}
