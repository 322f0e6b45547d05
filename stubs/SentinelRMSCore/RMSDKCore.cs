// Stand-in for Thales' SentinelRMSCore.dll, the managed wrapper of the Sentinel RMS licence
// runtime (native lsapiw64.dll), which is not served. It stands in for the licence runtime and
// server: it always refuses. No licence is ever found or granted, every request ends with the
// runtime's "no licence" code, and nothing in it can be set to grant one. The machine ID, lock
// code and licence hash are worked out from this machine and from the given text.
using System;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using SentinelRMSCore.Constants;
using SentinelRMSCore.RMSException;
using SentinelRMSCore.Structs;

namespace SentinelRMSCore
{
    public class RMSDKCore
    {
        private string _contactServer = string.Empty;
        private string _licenseFile = string.Empty;
        private bool _initialized;

        public uint VLSinitialize() { _initialized = true; return 0; }

        public uint VLScleanup() { _initialized = false; return 0; }

        public void VLSerrorHandle(int flag) { }

        public uint VLScontrolRemoteSession(int flag) { return 0; }

        public uint VLSsetContactServer(string server) { _contactServer = server ?? string.Empty; return 0; }

        public uint VLSsetFileName(Constants.Constants.VLS_FILE_TYPE type, string fileName) { _licenseFile = fileName ?? string.Empty; return 0; }

        public uint VLSsetUserTraceFile(int type, string fileName) { return 0; }

        public uint VLSsetTraceLevel(int level) { return 0; }

        public uint VLSsetBroadcastInterval(int interval) { return 0; }

        public uint VLSsetTimeoutInterval(int interval) { return 0; }

        /// <summary>Never grants: the feature has no licence here.</summary>
        public int LSRequest(string licenseSystem, string publisherName, string featureName, string version,
            ref uint unitsReqd, string logComment, ref object challenge, ref int lshandle)
        {
            throw Refuse(Constants.Constants.VLS_NO_LICENSE_GIVEN, "LSRequest", featureName, version);
        }

        public int LSRelease(int lshandle, uint unitsConsumed, string logComment)
        {
            throw Refuse(Constants.Constants.VLS_NO_LICENSE_GIVEN, "LSRelease", null, null);
        }

        /// <summary>No licence is installed: the list ends at once.</summary>
        public uint VLSgetLicenseInfo(ref VLSlicenseInfo[] licenseInfos)
        {
            licenseInfos = Array.Empty<VLSlicenseInfo>();
            throw Refuse(Constants.Constants.VLS_NO_MORE_FEATURES, "VLSgetLicenseInfo", null, null);
        }

        public uint VLSgetLicenseInfo(string featureName, string version, int index, string serverName, int unused, int licenseIndex, ref VLSlicenseInfo licenseInfo)
        {
            throw Refuse(Constants.Constants.VLS_NO_MORE_FEATURES, "VLSgetLicenseInfo", featureName, version);
        }

        public uint VLSgetFeatureInfo(string featureName, string version, int index, ref VLSFeatureInfo featureInfo)
        {
            throw Refuse(Constants.Constants.VLS_NO_MORE_FEATURES, "VLSgetFeatureInfo", featureName, version);
        }

        public uint VLSgetServInfo(string serverName, ref VLSservInfo servInfo)
        {
            throw Refuse(Constants.Constants.VLS_NO_SERVER_FOUND, "VLSgetServInfo", serverName, null);
        }

        /// <summary>Hash of one licence line (SHA-1, hex), as the runtime keys its licences.</summary>
        public uint VLScalculateLicenseHash(string licenseString, StringBuilder hash, ref int hashLength)
        {
            using (var sha = SHA1.Create())
            {
                var bytes = sha.ComputeHash(Encoding.UTF8.GetBytes(licenseString ?? string.Empty));
                var hex = BitConverter.ToString(bytes).Replace("-", string.Empty);
                hash.Append(hex);
                hashLength = hex.Length;
            }
            return 0;
        }

        public uint VLSinitMachineID(ref VLSmachineID machineID)
        {
            machineID = new VLSmachineID();
            return 0;
        }

        /// <summary>Fills the machine ID with the host name and its first address.</summary>
        public uint VLSgetMachineID(uint lockSelectorIn, ref VLSmachineID machineID, ref uint lockSelectorOut)
        {
            machineID.host_name = Dns.GetHostName();
            try
            {
                var addresses = Dns.GetHostAddresses(machineID.host_name);
                machineID.ip_addr = addresses.Length > 0 ? addresses[0].ToString() : "127.0.0.1";
            }
            catch (System.Net.Sockets.SocketException)
            {
                machineID.ip_addr = "127.0.0.1";
            }
            lockSelectorOut = lockSelectorIn;
            return 0;
        }

        /// <summary>Lock code: selector in hex, then a digest of the machine ID fields.</summary>
        public uint VLSmachineIDToLockCodeEx(ref VLSmachineID machineID, uint lockSelector, ref StringBuilder lockCode)
        {
            using (var sha = SHA1.Create())
            {
                var bytes = sha.ComputeHash(Encoding.UTF8.GetBytes(machineID.host_name + "|" + machineID.ip_addr + "|" + lockSelector));
                lockCode.Append(lockSelector.ToString("X4"));
                lockCode.Append(BitConverter.ToString(bytes, 0, 6).Replace("-", string.Empty));
            }
            return 0;
        }

        public uint VLSgetLibInfo(ref LS_LIBVERSION libVersion)
        {
            libVersion.szVersion = typeof(RMSDKCore).Assembly.GetName().Version.ToString();
            return 0;
        }

        private RMSLicenseCoreException Refuse(uint code, string method, string feature, string version)
        {
            var message = new StringBuilder(1024);
            Interface.LSAPI.LSGetMessage(0, (int)code, message, 1024);
            return new RMSLicenseCoreException(code, message + (feature == null ? string.Empty : " (" + feature + " " + version + ")") + ":" + method);
        }
    }
}
