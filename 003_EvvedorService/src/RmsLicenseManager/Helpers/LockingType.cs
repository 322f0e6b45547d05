namespace Evvedor.Service.RmsLicenseManager.Helpers;

/// <summary>
/// The values are cast straight from is_node_locked, so the numbers must match the SDK.
/// </summary>
public enum LockingType
{
    VLS_NODE_LOCKED = 0, /** LCM in Node Locked mode */
    VLS_FLOATING = 1, /** LCM Floating mode */
    VLS_DEMO_MODE = 2, /** LCM Server demo mode */
    VLS_CLIENT_NODE_LOCKED = 3 /** In a LCM net work, and client is server locked */
}
