/*
 * Three text-case choices with implicit values 0 to 2, so Lower is the default.
 */
namespace LandaRen.Core.Contact
{
    public enum CaseEnum
    {
        Lower,
        Upper,
        Mixed
    }
}
