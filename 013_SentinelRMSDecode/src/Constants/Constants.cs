using System;
using System.Linq;

namespace SentinelRMSDecode.Constants
{
    /// <summary>
    /// Holds only compile-time values. The struct files cast the UInt32 limits to int for
    /// SizeConst, so every limit used there must stay below Int32.MaxValue.
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// Members take the implicit values 0 and 1, so disable_vm_detection is 0. Reordering the
        /// members would change what is sent as vm_detection.
        /// </summary>
        public enum vmDetectionFlagT
        {
            disable_vm_detection,
            enable_vm_detection,
        }
        //All return codes are listed below
        // define the return codes which will be returned to the vendor from the VLS in syn with versionLS(7.5015)

        public const UInt32 VLScg_SUCCESS = 0;   //Successfull Comletion of Operation
        // constants used in vlsGenCode()
        public const UInt32 VLScg_NO_FEATURE_NAME = 2;   //No feature name passed
        /// <summary>
        /// These numbers are return values from the native generator and are compared as they are.
        /// Renumbering any of them breaks the matching with native results.
        /// </summary>
        public const UInt32 VLScg_INVALID_INT_TYPE = 3;   //Invalid integer argument
        public const UInt32 VLScg_EXCEEDS_MAX_VALUE = 4;   //Argument exceeds max. value for param
        public const UInt32 VLScg_LESS_THAN_MIN_VALUE = 5;   //Argument less than min value for param
        public const UInt32 VLScg_EXCEEDS_MAX_STRLEN = 6;   //String exceeds max. length for param
        public const UInt32 VLScg_NOT_MULTIPLE = 7;   //Param must be multiple of argument (step size)
        /// <summary>
        /// Both year errors share the 2000-2255 range, which is 256 years. A caller checking years
        /// ahead of the native call should use the same inclusive bounds.
        /// </summary>
        public const UInt32 VLScg_INVALID_DEATH_YEAR = 8;   //Invalid year - Must be 2000-2255
        public const UInt32 VLScg_INVALID_BIRTH_YEAR = 9;   //Invalid year - Must be 2000-2255
        public const UInt32 VLScg_INVALID_DATE = 10;   //Invalid date
        public const UInt32 VLScg_INVALID_HEX_TYPE = 11;   //Invalid hex arguemnt
        public const UInt32 VLScg_INVALID_IP_TYPE = 12;   //Invalid IP address specified
        public const UInt32 VLScg_INVALID_YEAR = 13;   //Invalid year specified
        public const UInt32 VLScg_RESERV_STR_ERR = 14;   //String argument has reserved chars used
        public const UInt32 VLScg_INVALID_RANGE = 15;   //Invalid Range
        public const UInt32 VLScg_INVALID_CHARS = 16;   //Invalid chars in argument
        public const UInt32 VLScg_SHORT_STRING = 17;   //String argument too short
        public const UInt32 VLScg_PREMATURE_TERM = 18;   //Premature termination of connection
        public const UInt32 VLScg_REMAP_DEFAULT = 19;   //symmetric key remapped to default key
        public const UInt32 VLScg_DECRYPT_FAIL = 20;   //license verification failed
        public const UInt32 VLScg_DYNAMIC_DECRYPT_FAILURE = 21;   // dynamic decryption failure
        public const UInt32 VLScg_INVALID_CHKSUM = 22;   //invalid checksum detected
        public const UInt32 VLScg_FIXED_STR_ERROR = 23;   //fixedstring error
        public const UInt32 VLScg_SECRET_DECRYPT_FAILURE = 24;   //error during secret decryption
        public const UInt32 VLScg_SIMPLE_ERROR = 25;   //simple internal error used for debugging
        public const UInt32 VLScg_MALLOC_FAILURE = 26;   //memory allocation failed.
        public const UInt32 VLScg_INTERNAL_ERROR = 27;   //Internal error encountered.
        public const UInt32 VLScg_UNKNOWN_LOCK = 28;   //key is not one of the known locking types
        public const UInt32 VLScg_VALUE_LARGE = 29;   //The value is too large
        public const UInt32 VLScg_INVALID_INPUT = 30;   //The input paramter is invalid.
        public const UInt32 VLScg_MAX_LIMIT_CROSSED = 31;   // The max. # of locks /holding lcitypes has been crossed
        public const UInt32 VLScg_NO_RESOURCES = 32;   //Not enough resoures for feature
        public const UInt32 VLScg_BAD_HANDLE = 33;   // Bad TLM handle
        public const UInt32 VLScg_FAIL = 34;   // Generic failure
        public const UInt32 VLScg_INVALID_VENDOR_CODE = 35;   // invalid vendor code structure
        public const UInt32 VLScg_VENDOR_ENCRYPTION_FAIL = 36;   //failure while encrypting vendor strings.
        // constants added in Version LS (6.2)
        public const UInt32 VLScg_INVALID_EXP_DATE = 37;   //date does not conform to "yyyy.mm.dd" format
        /// <summary>
        /// Uses the same 2000-2255 range as the birth and death years. Code 37 covers a date string
        /// that does not follow the "yyyy.mm.dd" form.
        /// </summary>
        public const UInt32 VLScg_INVALID_EXP_YEAR = 38;   //Invalid year - Must be 2000-2255
        public const UInt32 VLScg_INVALID_EXP_MONTH = 39;   //Invalid month
        //constants added in version LS(6.5)
        //comstants added for meters
        public const UInt32 VLScg_LICMETER_EXCEPTION = 40;  //Meter error from add/remove/ has been issued
        /// <summary>
        /// Listed with the meter error codes, although its comment describes an operation that was
        /// accepted. A caller that treats every code other than VLScg_SUCCESS as a failure will
        /// also treat this one as a failure.
        /// </summary>
        public const UInt32 VLScg_LICMETER_DECREMENT_OK = 41;  //a decrement operation has set the meter just to expire
        public const UInt32 VLScg_LICMETER_ACCESS_ERROR = 42;  //Cannot read/write cannot open file etc
        public const UInt32 VLScg_LICMETER_COUNTER_TOOLOW = 43;  //Not enough meter tokens to allow regular(uncounted usages)
        public const UInt32 VLScg_LICMETER_CORRUPT = 44;  //The counter file has been detected to be badly modified
        public const UInt32 VLScg_LICMETER_VERSION_MISMATCH = 45;  //Library and meter API version mismatch
        public const UInt32 VLScg_LICMETER_EMPTY = 46;  //First in/last out license meter is empty
        // constants added for FIL expiration
        public const UInt32 VLScg_PORTSERV_EXCEPTION = 47;  //Port server exception has been thrown
        public const UInt32 VLScg_PORTSERV_ACCESS_ERROR = 48;  //Lib unable to access Port server
        public const UInt32 VLScg_PORTSERV_VERSION_MISMATCH = 49;  //Lib and port server API version mismatch
        public const UInt32 VLScg_PORTSERV_CORRUPT = 50;  //First in/last out file has been corrupted
        public const UInt32 VLScg_EXPIRED_LICENSE = 51;  //First in/last out license port has expired
        // constants added for trial expiration
        public const UInt32 VLScg_INVALID_LICTYPE = 52;  //Invalid license type
        public const UInt32 VLScg_INVALID_TRIALDAYS = 53;  //Invalid trial days suplied
        // constants added for trial meter expiration
        public const UInt32 VLScg_INVALID_TRIAL_COUNT = 54;  //Invalid trial count supplied
        public const UInt32 VLScg_TRIALMETER_EMPTY = 55;  //Meter has expired
        /// <summary>
        /// Like code 41, this is a non-zero value that reports success. Tests against VLScg_SUCCESS
        /// alone will count it as an error.
        /// </summary>
        public const UInt32 VLScg_TRIAL_SUCCESS = 56;  //Successful trial
        // NO_FLOATING
        public const UInt32 VLScg_NO_NETWORK_AUTHORIZATION = 57;  //dec license is stand alone
        // NO_FEATURE
        public const UInt32 VLScg_NO_ENABLE_FEATURE = 58;  //license is not enabled for this feature
        //Unicode support
        public const UInt32 VLScg_VI18N_INITIALIZE_FAIL = 59;  //Fail to initialize Unicode functionality
        public const UInt32 VLScg_INVALID_NUM_SERVERS = 60;  // invalid number of servers(4.1)
        public const UInt32 VLScg_NO_CAPACITY_AUTHORIZATION = 61;  // no capacity based license(4.1)
        /// <summary>
        /// The numbering jumps from 61 to 70, so values 62 to 69 match no name here. A lookup from
        /// number to name needs a fallback for them.
        /// </summary>
        public const UInt32 VLScg_LICMETER_NOT_SUPPORTED = 70;
        public const UInt32 VLScg_INCORRECT_BASE_FEATURE_VAL = 71;  // invalid base feature value
        public const UInt32 VLScg_ENCRYPTION_FAIL = 72;  //encryption fails(time-tamper)
        public const UInt32 VLScg_INVALID_CAPACITY_SETTINGS = 73;  //invalid capacity settings
        public const UInt32 VLScg_EXP_DATE_BEFORE_START_DATE = 74;  //expiration date is less than start date
        // licensescui return codes
        public const UInt32 VLScg_INVALID_TRIALHOURS = 75;   // Invalid trial hours
        public const UInt32 VLScg_INVALID_TRIAL_EXECUTIONCOUNT = 76;   // Invalid trial execution count

        // New return codes added for multi server locks
        public const UInt32 VLScg_GETLOCK_FAIL = 77;   // GetLock failed. so licmeter cannot proceed further.
        public const UInt32 VLScg_GETLOCK_TIMEOUT = 78;   // GetLock timedout. so licmeter cannot proceed further.
        public const UInt32 VLScg_VENDOR_DECRYPTION_FAIL = 79;

        //added return codes for revocation Ticket verification API
        public const UInt32 VLScg_RT_VERSION_MISMATCH = 80;
        public const UInt32 VLScg_RT_REHOST_LINE_CORRUPT = 81;
        public const UInt32 VLScg_RT_TRANSACTION_ID_MISMATCH = 82;
        public const UInt32 VLScg_RT_LOCK_CODE_MISMATCH = 83;
        public const UInt32 VLScg_RT_REQUESTED_ACTION_NOT_PERFORMED = 84;
        public const UInt32 VLScg_RT_NON_REQUESTED_ACTION_PERFORMED = 85;
        public const UInt32 VLScg_RT_ACTION_STATUS_NOT_SUCCESS = 86;

        public const UInt32 VLScg_RT_REQUEST_EMPTY = 87;
        public const UInt32 VLScg_RT_REQUEST_LINE_INVALID = 88;
        public const UInt32 VLScg_RT_REHOST_TICKET_INVALID_TLV_STRUCT = 89;
        public const UInt32 VLScg_RT_REHOST_TAG_MISSING = 90;
        public const UInt32 VLScg_RT_VERSION_TAG_MISSING = 91;
        public const UInt32 VLScg_RT_TRANSACTION_ID_TAG_MISSING = 92;
        public const UInt32 VLScg_RT_LOCK_SELECTOR_TAG_MISSING = 93;
        public const UInt32 VLScg_RT_LOCK_SELECTOR_MISMATCH = 94;
        public const UInt32 VLScg_RT_LOCK_CODE_TAG_MISSING = 95;
        public const UInt32 VLScg_RT_REHOST_LINE_TAG_MISSING = 96;
        public const UInt32 VLScg_RT_HASH_TAG_MISSING = 97;
        public const UInt32 VLScg_RT_TIME_STAMP_MISMATCH = 98;
        public const UInt32 VLScg_RT_TIME_STAMP_TAG_MISSING = 99;
        public const UInt32 VLScg_RT_VERIFY_SINGLE_ERROR = 100;
        public const UInt32 VLScg_RT_VERIFY_MULTIPLE_ERRORS = 101;
        public const UInt32 VLScg_RT_BUFFER_TOO_SMALL = 102;
        public const UInt32 VLScg_RT_PARAMETERS_ERROR = 103;
        public const UInt32 VLScg_RT_ALLOCATE_MEMORY_FAILURE = 104;
        public const UInt32 VLScg_RT_UNSUPPORTED_OPERATION_TYPE = 105;
        public const UInt32 VLScg_RT_INVALID_REQUEST_DATA = 106;
        public const UInt32 VLScg_RT_TAG_NOT_FOUND = 107;
        /// <summary>
        /// The same name without the RT_ prefix at 102 is a separate code. Keep the two apart when
        /// mapping results.
        /// </summary>
        public const UInt32 VLScg_BUFFER_TOO_SMALL = 108;
        public const UInt32 VLScg_RT_INSUFFICIENT_TOKENS_TO_REVOKE = 109;
        public const UInt32 VLScg_RT_MIXED_OPERATION_TYPE_UNSUPPORTED = 110;
        public const UInt32 VLScg_RT_INFINITE_LIC_FINITE_REQ = 111;
        public const UInt32 VLScg_RT_RDNT_LIC_UNSUPPORED = 112;
        public const UInt32 VLScg_RT_CORRUPT_ORIG_REQ = 113;
        public const UInt32 VLScg_RT_CUSTOM_DATA_TAG_MISSING = 114;
        public const UInt32 VLScg_RT_CUSTOM_DATA_MISMATCH = 115;
        public const UInt32 VLScg_RT_REVOCATION_TYPE_MISMATCH = 116;
        public const UInt32 VLScg_TOO_MANY_OPERATIONS_FOR_SINGLE_PT = 117;
        public const UInt32 VLScg_VENDOR_ID_MISMATCH = 118;
        public const UInt32 VLScg_CODGEN_VERSION_UNSUPPORTED = 119; // vlsGenCode Version not supported
        public const UInt32 VLScg_DEFERRED_REVOKE_DAYS_INVALID = 120;
        public const UInt32 VLScg_OLD_PT_GENERATION_UNSUPPORTED = 121;
        public const UInt32 VLScg_INVALID_LICENSE = 122;//loading of the license gave wrong results.
        //constant added for 11.5 release
        public const UInt32 VLScg_RESERV_CHAR_ERR = 130;


        /// <summary>
        /// The numbering jumps again from 122 to 130, so 123 to 129 have no name here.
        /// </summary>
        public const UInt32 VLScg_LOWER_THAN_MIN_STRLEN = 131;   //String lesser than min length

        // Constants for Null parameter and System exception failure
        public const UInt32 VLScg_NULL_VALUE_PARAMETER = 500;  //Null value is passed
        /// <summary>
        /// These two sit far above the generator range (500 and 501). A range check such as "code
        /// &lt;= 131" would miss them.
        /// </summary>
        public const UInt32 VLScg_SYSTEM_EXCEPTION = 501;  //System exception occured
        //License File LIC ID string
        public const UInt32 VLS_MAXFEALEN = 64;

        /// <summary>
        /// Each of the fixed buffer sizes below also sets the byte size of a field in the marshaled
        /// structs. Changing one here changes the layout the native side sees.
        /// </summary>
        public const UInt32 RMS_MAX_PARAMETER_LEN = 512;

        /// <summary>
        /// Sets the length of server_locking_crit1/2 and server_lock_info1/2 in every CodeT
        /// variant. It equals VLScg_MAX_NUM_SERVERS.
        /// </summary>
        public const UInt32 RMS_MAX_NUM_SERVER_LOCK = 11;
        /// <summary>
        /// Used as SizeConst for client locks, keys_per_node, site_lic_info and secrets. It matches
        /// VLScg_MAX_NUM_NL_CLIENTS, VLScg_MAX_NUM_SUBNETS and VLScg_MAX_NUM_SECRETS, which are all
        /// 7.
        /// </summary>
        public const UInt32 RMS_MAX_NUM_CLIENT_LOCK = 7;
        public const UInt32 RMS_MAX_NUM_SUBNET = 7;
        public const UInt32 RMS_MAX_SUBNET_LEN = 16;
        public const UInt32 RMS_MAX_LOCK_CODE_LEN = 20;

        public const UInt32 RMS_LICENSE_SZ = 2048;
        public const UInt32 RMS_MAX_TEMPLATE_NAME_SZ = 50;
        public const UInt32 RMS_MAX_TMPLGROUP_NAME_SZ = 50;

        public const UInt32 RMS_MAX_NUM_TEMPLATES = 40;

        public const UInt32 RMS_MAX_STRING_DATA_VALUE_SZ = 512;

        // codegen versions
        public const UInt32 VLScg_CODEGEN_VERSION_7 = 7; // codegen version 7.x
        public const UInt32 VLScg_CODEGEN_VERSION_8 = 8; // codegen version 8.x
        public const UInt32 VLScg_CODEGEN_VERSION_9 = 9; // codegen version 9.x
        public const UInt32 VLScg_CODEGEN_VERSION_10 = 10; // codegen version 10.1.x
        public const UInt32 VLScg_CODEGEN_VERSION_11 = 11; // codegen version 11.5.x
        // code_type
        public const UInt32 VLScg_SHORT_CODE = 0;
        public const UInt32 VLScg_LONG_CODE = 1;
        public const UInt32 VLScg_SHORT_NUMERIC_CODE = 2;
        // additive
        public const UInt32 VLScg_ADDITIVE = 0;
        public const UInt32 VLScg_EXCLUSIVE = 1;
        // key_type
        public const UInt32 VLScg_FLOATING = 0;
        // server locking mode
        public const UInt32 VLScg_BOTH_NODE_LOCKED = 1;
        /// <summary>
        /// The server locking mode values start at 1, and no name is given to 0.
        /// </summary>
        public const UInt32 VLScg_DEMO_MODE = 2;
        public const UInt32 VLScg_CLIENT_NODE_LOCKED = 3;
        // holding crit
        public const UInt32 VLScg_HOLD_NONE = 0;
        public const UInt32 VLScg_HOLD_VENDOR = 1;
        public const UInt32 VLScg_HOLD_CODE = 2;
        // sharing_crit
        public const UInt32 VLScg_NO_SHARING = 0;
        public const UInt32 VLScg_USER_SHARING = 1;
        public const UInt32 VLScg_HOSTNAME_SHARING = 2;
        public const UInt32 VLScg_XDISPLAY_SHARING = 3;
        public const UInt32 VLScg_VENDOR_SHARING = 4;

        public const UInt32 VLScg_NO_TEAM = 0;
        public const UInt32 VLScg_USER_BASED_TEAM = 1;
        public const UInt32 VLScg_HOSTNAME_BASED_TEAM = 2;
        public const UInt32 VLScg_XDISPLAY_BASED_TEAM = 3;
        public const UInt32 VLScg_VENDOR_BASED_TEAM = 4;

        // standalone_flag
        public const UInt32 VLScg_NETWORK = 0;
        /// <summary>
        /// The value 1 means standalone here, but the same number means VLScg_USER_SHARING or
        /// VLScg_HOLD_VENDOR in other groups. Compare each field only against its own group.
        /// </summary>
        public const UInt32 VLScg_STANDALONE = 1;

        // out_licType flag
        public const UInt32 VLScg_PERPETUAL = 2;

        // grace periosd and overdraft flags
        public const UInt32 VLScg_NO_GRACE_PERIOD = 0;
        public const UInt32 VLScg_STANDARD_GRACE_PERIOD = 1;


        /// <summary>
        /// The fixed array lengths in the structs use the RMS_ limits with the same values, not
        /// these names.
        /// </summary>
        public const UInt32 VLScg_MAX_NUM_SERVERS = 11;
        public const UInt32 VLScg_MAX_NUM_NL_CLIENTS = 7;
        public const UInt32 VLScg_MAX_NUM_ADDL_NL_CLIENTS = 1000;
        /// <summary>
        /// This is a character count. The 513-char feature_name and feature_version fields are this
        /// value plus 1 for the terminator.
        /// </summary>
        public const UInt32 VLScg_MAX_CODE_COMP_LEN = 512;

        /// <summary>
        /// This is the character count without the terminator. String1 uses 16 + 1 = 17 chars.
        /// </summary>
        public const UInt32 VLScg_MAX_SERVER_LOCK_INFO_LEN = 16;
        public const UInt32 VLScg_MAX_NL_CLIENT_INFO_LEN = 16;

        /// <summary>
        /// Sets the length of num_keys, which is 63 Int32 values or 252 bytes.
        /// </summary>
        public const UInt32 VLScg_MAX_NUM_FEATURES = 63;


        public const UInt32 VLScg_MAX_NUM_SUBNETS = 7;
        /// <summary>
        /// This is the old subnet length, used by String4_823 (40 + 1 = 41 chars). String4 uses 65
        /// instead.
        /// </summary>
        public const UInt32 VLScg_MAX_SUBNET_INFO_LEN = 40;

        public const UInt32 VLScg_MAX_NUM_SECRETS = 7;
        public const UInt32 VLScg_MAX_SECRET_LEN = 16;


        /// <summary>
        /// The vendor_info and plain_vendor_info buffers in CodeT823 and CodeT830 are this value +
        /// 1, which is 512 chars.
        /// </summary>
        public const UInt32 VLScg_MAX_VENINFOLEN = 511;

        public const UInt32 VLS_MAXSRVLOCKLEN = 250;

        public const UInt32 MAX_BUFFER_LEN = 1024;

        // vendor log encryption levels
        public const UInt32 VLScg_ENCRYPTED = 0;
        public const UInt32 VLScg_EXPANDED_READABLE = 1;
        public const UInt32 VLScg_CONCISE_READABLE = 2;

        // clock_tamper_flag
        public const UInt32 VLScg_NO_CHECK_TAMPER = 0;
        public const UInt32 VLScg_CHECK_TAMPER = 1;

        // License File Types
        public const UInt32 VLScg_SINGLE_KEY = 0;
        public const UInt32 VLScg_MULTI_KEY = 1;

        // Redudancy Types
        public const UInt32 VLScg_NON_REDUNDANT_CODE = 0;
        public const UInt32 VLScg_REDUNDANT_CODE = 1;

        // majority_rule
        public const UInt32 VLScg_MAJORITY_RULE_NOT_FOLLOWS = 0;
        public const UInt32 VLScg_MAJORITY_RULE_FOLLOWS = 1;

        // capacity_flag
        public const UInt32 VLScg_CAPACITY_NONE = 0;
        public const UInt32 VLScg_CAPACITY_NON_POOLED = 1;
        public const UInt32 VLScg_CAPACITY_POOLED = 2;

        /// <summary>
        /// FAIL is 1 while LS_SUCCESS is 0. These belong to a different result scheme from the
        /// VLScg_ codes, where 1 has no name.
        /// </summary>
        public const UInt32 FAIL = 1;

        public const UInt32 LS_SUCCESS = 0;

        // New constants for meters
        public const UInt32 VLS_MAX_LICENSE_SIZE = 5200;
        /// <summary>
        /// Exactly twice VLS_MAX_LICENSE_SIZE (5200 * 2).
        /// </summary>
        public const UInt32 VLS_MAX_CUSTOM_LICENSE_SIZE = 10400;
        // Vista support for Codegen

        public const uint VLScg_VM_ALLOWED = 0;
        /// <summary>
        /// This numeric value and the string form below must agree ("0" is allowed and "1" is
        /// disallowed). Change them as a pair.
        /// </summary>
        public const uint VLScg_VM_DISALLOWED = 1;
        public const string VLScg_VM_ALLOWED_STRING = "0";
        public const string VLScg_VM_DISALLOWED_STRING = "1";

        /// <summary>
        /// These are single-bit masks (bit 12 and bit 13) and can be ORed into a locking criteria
        /// value together with other bits.
        /// </summary>
        public const uint VLScg_LOCK_CPU_INFO = 0x00001000;
        public const uint VLScg_LOCK_UUID = 0x00002000;


        // Vendor info crit fields
        public const uint VLScg_MAX_PRIVATE_VENINFOLEN_OLD = 395;
        /// <summary>
        /// Public, redundant and old private vendor info all share 395. CodeT's plain_vendor_info
        /// is 395 + 1 = 396 chars.
        /// </summary>
        public const uint VLScg_MAX_PUBLIC_VENINFOLEN = 395;
        public const uint VLScg_MAX_REDUNDANT_VENINFOLEN = 395;
        /// <summary>
        /// This is the byte buffer size, larger than the 2000 chars allowed in content. CodeT's
        /// vendor_info is 2116 + 1 = 2117 chars.
        /// </summary>
        public const uint VLScg_MAX_PRIVATE_VENINFO_BUFFER_LEN = 2116;
        public const uint VLScg_MAX_PRIVATE_VENINFO_ALLOWED_LEN = 2000;

        /// <summary>
        /// Likely includes room for a terminator, as the other lengths here do. Do not assume a
        /// 17-byte digest.
        /// </summary>
        public const uint VLS_MAX_LICENSE_HASH_LEN = 17;
        public const uint VLS_TRANSACTION_ID_LENGTH = 8;
        // Operation types for PT generation.

        public const byte VLScg_REHOST_OPERATION_ADD = (byte)'A';
        /// <summary>
        /// Stored as the ASCII byte of a letter, so an operation type can be compared directly with
        /// a byte read from ticket data.
        /// </summary>
        public const byte VLScg_REHOST_OPERATION_REVOKE_FULL = (byte)'R';
        public const byte VLScg_REHOST_OPERATION_REVOKE_PARTIAL = (byte)'P';

        public const uint MAX_REDUNDANT_SERVERS_IN_PT = 11;
    }
}
