/*
 * Immutable result of a proxy-setting update, holding only a status given to the constructor.
 */
using Evvedor.Service.NextGen.Constants.Enum;

namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class UpdateProxySettingResponse
{
    public UpdateProxySettingResponse(ProxySettingResponseStatus status)
    {
        Status = status;
    }

    public ProxySettingResponseStatus Status { get; }
}
