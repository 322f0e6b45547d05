// Stand-in types of Thales' SentinelRMSCore.dll (see RMSDKCore.cs).
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace SentinelRMSCore.Constants
{
    public static class Constants
    {
        public const uint VLS_NO_SERVER_FOUND = 3;
        public const uint VLS_NO_MORE_FEATURES = 10;
        public const uint VLS_NO_LICENSE_GIVEN = 18;

        public enum VLS_FILE_TYPE
        {
            VLS_LICENSE_FILE = 0,
        }
    }
}

namespace SentinelRMSCore.Interface
{
    public static class LSAPI
    {
        /// <summary>Writes the text of a runtime status code into buffer; returns 0.</summary>
        public static uint LSGetMessage(int lshandle, int value, StringBuilder buffer, uint bufferSize)
        {
            if (bufferSize == 0) return 0xC8001009;
            string text;
            switch ((uint)value)
            {
                case Constants.Constants.VLS_NO_SERVER_FOUND: text = "No licence server found (standalone, no licence runtime here)."; break;
                case Constants.Constants.VLS_NO_MORE_FEATURES: text = "No more features: no licence is installed."; break;
                case Constants.Constants.VLS_NO_LICENSE_GIVEN: text = "No licence given for the feature."; break;
                default: text = "Licence runtime status " + value + "."; break;
            }
            buffer.Clear();
            buffer.Append("Error[" + value + "]: " + text);
            if (buffer.Length > bufferSize) buffer.Length = (int)bufferSize;
            return 0;
        }
    }
}

namespace SentinelRMSCore.RMSException
{
    public class RMSLicenseCoreException : Exception
    {
        private readonly uint _errorCode;
        private readonly string _errorMessage;

        public RMSLicenseCoreException(uint errorCode, string errorMessage) : base(errorMessage)
        {
            _errorCode = errorCode;
            _errorMessage = errorMessage;
        }

        public uint getErrorCode() { return _errorCode; }

        public string getErrorMessage() { return _errorMessage; }
    }
}

namespace SentinelRMSCore.Structs
{
    [StructLayout(LayoutKind.Sequential)]
    public struct VLSmachineID
    {
        public string ip_addr;
        public string host_name;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct VLSservInfo
    {
        public int structSz;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct LS_LIBVERSION
    {
        public string szVersion;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct VLSlicenseInfo
    {
        public int structSz;
        public string feature_name;
        public string version;
        public string vendor_info;
        public string plain_vendor_info;
        public string cl_lock_info;
        public string server_locking_info;
        public string site_license_info;
        public string license_hash;
        public long birth_day;
        public long death_day;
        public long capacity;
        public int capacity_flag;
        public int check_time_tamper;
        public int commuter_max_checkout_days;
        public int concurrency;
        public int conversion_time;
        public int elan_key_flag;
        public int grace_period_calendar_days;
        public int grace_period_elapsed_hours;
        public int grace_period_flag;
        public int holding_crit;
        public int hold_time;
        public int isCommuter;
        public int isRedundant;
        public int is_additive;
        public int is_node_locked;
        public int is_standalone;
        public int key_life_time;
        public int license_version;
        public int lic_type;
        public int local_request_lockcrit_flag;
        public int local_request_lockcrit_float;
        public int local_request_lockcrit_min_num;
        public int local_request_lockcrit_required;
        public int locking_crit;
        public int log_encrypt_level;
        public int majority_rule;
        public int meter_value;
        public int num_licenses;
        public int num_servers;
        public int num_subnets;
        public int overdraft_flag;
        public int overdraft_hours;
        public int overdraft_users;
        public int sharing_crit;
        public int sharing_limit;
        public int soft_num_licenses;
        public int trial_calendar_period_left;
        public int trial_current_status;
        public int trial_days_count;
        public int trial_elapsed_hours;
        public int trial_executions_left;
        public int trial_execution_count;
        public int vm_detection;
        public int license_state;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct VLSFeatureInfo
    {
        public int structSz;
        public string feature_name;
        public string version;
        public string vendor_info;
        public string plain_vendor_info;
        public string cl_lock_info;
        public string server_locking_info;
        public string site_license_info;
        public int birth_day;
        public int death_day;
        public int capacity;
        public int capacity_flag;
        public int check_time_tamper;
        public int commuter_max_checkout_days;
        public int concurrency;
        public int conversion_time;
        public int elan_key_flag;
        public int grace_period_calendar_days;
        public int grace_period_elapsed_hours;
        public int grace_period_flag;
        public int holding_crit;
        public int hold_time;
        public int isCommuter;
        public int isRedundant;
        public int is_additive;
        public int is_node_locked;
        public int is_standalone;
        public int key_life_time;
        public int license_version;
        public int lic_type;
        public int local_request_lockcrit_flag;
        public int local_request_lockcrit_float;
        public int local_request_lockcrit_min_num;
        public int local_request_lockcrit_required;
        public int locking_crit;
        public int log_encrypt_level;
        public int majority_rule;
        public int meter_value;
        public int num_licenses;
        public int num_servers;
        public int num_subnets;
        public int overdraft_flag;
        public int overdraft_hours;
        public int overdraft_users;
        public int sharing_crit;
        public int sharing_limit;
        public int soft_num_licenses;
        public int trial_calendar_period_left;
        public int trial_current_status;
        public int trial_days_count;
        public int trial_elapsed_hours;
        public int trial_executions_left;
        public int trial_execution_count;
        public int vm_detection;
        public int trial_elapsed_period_left;
        public int isGraceLicense;
    }
}
