/*
 * Explicit codes: Success is zero and Fail is one; default(ProxySettingResponseStatus) is Success.
 */
namespace Evvedor.Service.NextGen.Constants.Enum;

public enum ProxySettingResponseStatus
{
    Success = 0,
    Fail = 1,
}
