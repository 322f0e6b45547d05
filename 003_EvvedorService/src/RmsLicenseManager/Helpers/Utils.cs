/*
 * Static helpers around the Sentinel RMS native API. They convert a decoded license's expiry
 * fields to a DateTime, turn status codes into message text, build a formatted locking code for
 * the local machine, read the library version, probe whether a license server answers, and clean
 * file names. Each SDK helper creates and initialises its own RMSDKCore, so calls share no state.
 * LockSelectors is the flag set used both by GetLockingCode and by
 * LicenseInformation.LockingCriteria.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using SentinelRMSCore;
using SentinelRMSCore.Interface;
using SentinelRMSCore.RMSException;
using SentinelRMSCore.Structs;

namespace Evvedor.Service.RmsLicenseManager.Helpers;

/// <summary>
///     Provides helper methods for several common API related operations.
/// </summary>
internal class Utils
{
    public static DateTime GetExpiryFromCodeT(SentinelRMSDecode.Structs.CodeT licStruct)
    {
        // death_day -1 means no expiry. death_month is zero-based here, hence the +1. A result
        // equal to the fixed date in the check is also mapped to MaxValue. Out-of-range fields
        // make the DateTime constructor throw.
        if (licStruct.death_day == -1) return DateTime.MaxValue;

        {
            var dt = new DateTime(licStruct.death_year, licStruct.death_month + 1, licStruct.death_day);
            if (dt != new DateTime(2500, 12, 31))
                return dt;
        }

        return DateTime.MaxValue;
    }

    /// <summary>
    ///     returns the error message for a given error code.
    /// </summary>
    /// <param name="status"></param>
    /// <returns></returns>
    internal static string GetErrorMsgString(uint status)
    {
        // Uses a 1024-character buffer; any lookup failure surfaces as RMSLicenseCoreException
        // from LsGetMessage.
        var statusStr = new StringBuilder(1024);
        LsGetMessage(0, (int)status, ref statusStr);
        return statusStr.ToString();
    }

    internal static string GetLockingCode(ref LockSelectors lockSelectorsIn)
    {
        // The requested selectors go in; after the SDK calls, the ref parameter holds the
        // selectors the SDK reports back.
        var locking = (uint)lockSelectorsIn;
        var lockSelectorsOut = locking;
        var lockCode = new StringBuilder(50);
        VLSmachineID requestMachIdData;
        requestMachIdData = new VLSmachineID();
        var rmsDKCore = new RMSDKCore();
        rmsDKCore.VLSinitialize();
        rmsDKCore.VLSinitMachineID(ref requestMachIdData);
        rmsDKCore.VLSgetMachineID(locking, ref requestMachIdData, ref lockSelectorsOut);
        rmsDKCore.VLSmachineIDToLockCodeEx(ref requestMachIdData, locking, ref lockCode);
        lockSelectorsIn = (LockSelectors)lockSelectorsOut;
        // Adds a space after every fourth character, so "AAAABBBBCCCCDDDD" becomes "AAAA BBBB CCCC
        // DDDD". A code shorter than 12 characters makes Insert throw.
        return lockCode.ToString().Insert(4, " ").Insert(9, " ").Insert(14, " ");
    }

    internal static string GetRmsLibVersion()
    {
        var rmsDKCore = new RMSDKCore();
        rmsDKCore.VLSinitialize();
        var libInfo = new LS_LIBVERSION();
        rmsDKCore.VLSgetLibInfo(ref libInfo);
        return libInfo.szVersion;
    }

    internal static bool LicenseManagerRunning(string licenseServer)
    {
        // "NO-NET" or "NO_NET" in any letter case counts as running without any SDK call. Null
        // skips this shortcut and is passed on to the SDK.
        if (licenseServer != null && (licenseServer.ToUpperInvariant() == "NO-NET" || licenseServer.ToUpperInvariant() == "NO_NET"))
            return true;
        VLSservInfo servInfoData;
        servInfoData = new VLSservInfo();
        servInfoData.structSz = 0;
        servInfoData.structSz = Marshal.SizeOf(servInfoData);
        var rmsDKCore = new RMSDKCore();
        rmsDKCore.VLSerrorHandle(0);
        rmsDKCore.VLSinitialize();
        rmsDKCore.VLSsetBroadcastInterval(0);
        rmsDKCore.VLSsetTimeoutInterval(1);
        try
        {
            rmsDKCore.VLSgetServInfo(licenseServer, ref servInfoData);
        }
        catch (RMSLicenseCoreException e)
        {
            // Error codes 3, 4 and 5 return false. Any other RMS error is rethrown, and other
            // exception types are not caught here.
            switch (e.getErrorCode())
            {
                case 3:
                case 4:
                case 5:
                    return false;
                default:
                    throw;
            }
        }

        return true;
    }

    internal static uint LsGetMessage(int lshandle, int value, ref StringBuilder buffer)
    {
        // Returns 0 or throws. A null buffer (code 500), every non-zero status, and any other
        // exception (with its status, or 501 when the status is still 0) end as an
        // RMSLicenseCoreException whose message ends in ":LSGetMessage".
        if (buffer == null)
            throw new RMSLicenseCoreException(500, "Error[500]: API called with null value for parameter buffer:LSGetMessage");
        uint status = 0;
        try
        {
            var bufferSize = (uint)1024;
            var bufferRef = new StringBuilder(1024);
            status = LSAPI.LSGetMessage(0, value, bufferRef, bufferSize);
            buffer = bufferRef;
            // This status replaces the buffer text with a fixed message before the exception below
            // is thrown.
            if (status == 0xC8001009) buffer = new StringBuilder("bufferSize is 0. Cannot print the error message.");
            if (status != 0)
                throw new RMSLicenseCoreException(status, buffer.ToString());
        }
        catch (RMSLicenseCoreException ls)
        {
            // The exception thrown in the try block is caught here too and rethrown with
            // ":LSGetMessage" appended.
            throw new RMSLicenseCoreException(ls.getErrorCode(), ls.getErrorMessage() + ":LSGetMessage");
        }
        catch (Exception e)
        {
            if (status != 0)
                throw new RMSLicenseCoreException(status, e + ":LSGetMessage");
            throw new RMSLicenseCoreException(501, e + ":LSGetMessage");
        }

        return status;
    }

    public static string FormatFileName(string fileName)
    {
        // Replaces each character outside the pattern's allowed set with '_', then collapses runs
        // of '_'. For example, "a/b??c" becomes "a_b__c" and then "a_b_c".
        var result = Regex.Replace(fileName, "[^0-9a-zA-Z-_.\\s]", "_");
        result = Regex.Replace(result, "_+", "_");
        return result;
    }

    /// <summary>
    /// Bit flags for machine-locking criteria, combined with bitwise OR; VLS_LOCK_UUID is processor
    /// ID plus CPU info, 512 | 4096 = 4608.
    /// </summary>
    [Flags]
    internal enum LockSelectors
    {
        VLS_LOCK_ID_PROM = (1 << 0),
        VLS_LOCK_IP_ADDR = (1 << 1),
        VLS_LOCK_DISK_ID = (1 << 2),
        VLS_LOCK_HOSTNAME = (1 << 3),
        VLS_LOCK_ETHERNET = (1 << 4),
        VLS_LOCK_NW_SERIAL = (1 << 6),
        VLS_LOCK_PORTABLE_SERV = (1 << 7),
        VLS_LOCK_CUSTOM = (1 << 8),
        VLS_LOCK_PROCESSOR_ID = (1 << 9),
        VLS_LOCK_CUSTOM_EX = (1 << 10),
        VLS_LOCK_HARD_DISK_SERIAL = (1 << 11),
        VLS_LOCK_CPU_INFO = (1 << 12),
        VLS_LOCK_UUID = (VLS_LOCK_PROCESSOR_ID | VLS_LOCK_CPU_INFO)
    }
}
