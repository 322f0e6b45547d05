/*
 * Declares how proxy settings are opened, closed, saved and read back as ProxySettingDetails.
 */
using Evvedor.Service.Constants.Model;

namespace Evvedor.Service.LicenseStore;

public interface IProxyDataAccess
{
    void OpenProxySetting();
    void CloseProxySetting();
    void SetProxySetting(ProxySettingDetails proxySettingDetails);
    ProxySettingDetails GetProxySetting();
}
