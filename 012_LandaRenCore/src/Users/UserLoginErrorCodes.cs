/*
 * Login outcome codes, where NoError is 0 and the other codes are failures.
 */
namespace LandaRen.Core.Users
{
    public enum UserLoginErrorCodes
    {
        NoError,
        UnmappedDomainAccount,
        InvalidCredentials,
        TraceCredentialsNotAllowed
    }
}
