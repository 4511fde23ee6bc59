/*
 * A single failure code, General, at zero, which is also the enum's default value.
 */
namespace LandaRen.Core.Exceptions
{
    public enum FailureCodesEnum
    {
        General = 0
    }
}
