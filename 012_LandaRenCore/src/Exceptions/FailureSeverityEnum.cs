/*
 * Three severity levels, numbered by position: Information 0, Warning 1, Error 2.
 */
namespace LandaRen.Core.Exceptions
{
    public enum FailureSeverityEnum
    {
        Information,
        Warning,
        Error
    }
}
