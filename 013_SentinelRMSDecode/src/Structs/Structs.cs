/*
 * Declares blittable-style mirrors of native structures, so that their field order, fixed buffer
 * sizes and packing decide the exact byte layout when the runtime marshals them between managed
 * and unmanaged memory. CodeT, CodeT823 and CodeT830 are three layouts of the same code-parameter
 * record: they share a long common prefix and differ only in a few buffer sizes and in two
 * trailing fields. The small String* structs are fixed-length ANSI character buffers used as array
 * elements inside those records. The two revocation structs describe ticket data: one holds inline
 * strings, and the other holds pointers to memory owned elsewhere.
 */
using System;
using System.Runtime.InteropServices;
using SentinelRMSDecode.Constants;

namespace SentinelRMSDecode.Structs
{
    /// <summary>
    /// Offsets follow declaration order with 4-byte packing, so any change in a buffer size moves
    /// every later field. For example, five Int32s (20 bytes), two 11-element Int32 arrays (88) and
    /// one 7-element array (28) plus three Int32s (12) put feature_name at offset 148. The two
    /// 513-byte strings end at 1174, so birth_day gets 2 padding bytes and starts at 1176. This
    /// variant also carries a 2117-byte vendor_info, a 396-byte plain_vendor_info and two extra
    /// trailing Int32s.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct CodeT
    {
        public Int32 code_type;
        public Int32 additive;
        public Int32 client_server_lock_mode;
        public Int32 holding_crit;
        public Int32 sharing_crit;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public Int32[] server_locking_crit1;

        /// <summary>
        /// Each of these ByValArray fields is copied inline as exactly SizeConst elements (11 here,
        /// 44 bytes), not as a pointer. When such an array is marshaled to native memory, it has to
        /// be allocated with that many elements, because an embedded array shorter than the
        /// declared length fails to marshal.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public Int32[] server_locking_crit2;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public Int32[] client_locking_crit;

        public Int32 standalone_flag;
        public Int32 out_lic_type;
        public Int32 clock_tamper_flag;

        /// <summary>
        /// ByValTStr embeds the string as a 513-byte ANSI buffer inside the struct, which leaves
        /// room for 512 characters plus the terminating null. The literal 513 is used rather than a
        /// constant, so editing RMS_MAX_PARAMETER_LEN does not resize it.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 513)]
        public String feature_name;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 513)]
        public String feature_version;

        public Int32 birth_day;
        public Int32 birth_month;
        public Int32 birth_year;

        public Int32 death_day;
        public Int32 death_month;
        public Int32 death_year;

        public Int32 num_servers;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public String1[] server_lock_info1;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public String1[] server_lock_info2;

        // 8 changes
        public Int32 num_nl_clients;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String2[] nl_client_lock_info;

        /// <summary>
        /// Sized by VLScg_MAX_NUM_FEATURES, so this array is 63 Int32s (252 bytes) inline, whatever
        /// num_features holds.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_NUM_FEATURES)]
        public Int32[] num_keys;

        // 8 changes
        public Int32 soft_limit;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public Int32[] keys_per_node;

        /// <summary>
        /// The site_lic_info array after this count always spans 7 String4 elements of 65 bytes
        /// each (455 bytes, padded to 456 before share_limit), independent of the value stored in
        /// num_subnets.
        /// </summary>
        public Int32 num_subnets;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String4[] site_lic_info;

        public Int32 share_limit;
        public Int32 key_life_units;
        public Int32 key_lifetime;
        public Int32 key_hold_units;
        public Int32 key_holdtime;

        //8 changes
        public Int32 num_secrets;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String3[] secrets;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 2117)]
        public String vendor_info;  // used to be in 830 
        public Int32 licType;
        public Int32 trialDaysCount;
        public Int32 use_auth_code;
        public Int32 numeric_type;

        /// <summary>
        /// A C# long is 8 bytes, but with Pack = 4 it is aligned only to a 4-byte boundary, so no
        /// extra padding is inserted before it. The native side has to use the same packing, or
        /// this field and everything after it would be misread.
        /// </summary>
        public long conversion_time;

        public Int32 isRedundant;  // used in 830
        public Int32 majority_rule;     // used in 830
        public Int32 isCommuter; // 840
        public Int32 commuter_max_checkout_days;  // 840
        public Int32 log_encrypt_level; // 840

        // 840 changes
        public Int32 elan_key_flag;

        // v8.5 changes
        public Int32 vendor_code;
        public Int32 version_num;
        public Int32 licensing_crit;

        public Int32 meter_value;

        // 850 changes
        public Int32 num_features;

        public Int32 key_type; // floating or not

        // 8 changes
        public Int32 capacity_flag;
        public Int32 capacity_units;
        public Int32 capacity;

        // 8 changes
        public Int32 grace_period_flag;
        public Int32 grace_period_calendar_days;
        public Int32 grace_period_elapsed_hours;

        // 8 changes
        public Int32 overdraft_flag;
        public Int32 overdraft_hours;
        public Int32 overdraft_users;
        public Int32 overdraft_users_isPercent;

        // knox changes
        public Int32 local_request_lockcrit_flag;
        public Int32 local_request_lockcrit_required;
        public Int32 local_request_lockcrit_float;
        public Int32 local_request_lockcrit_min_num;

        public Int32 trial_elapsed_hours;

        public Int32 trial_execution_count;

        // major change to keep backward compability with 8.3.x codegen version.
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLScg_MAX_PRIVATE_VENINFOLEN_OLD + 1)]
        public String plain_vendor_info;

        // Vista checks added as reset to last 4 bytes

        public Int32 vm_detection;

        /// <summary>
        /// As the last field, its offset is the sum of every buffer above, including the 2117-byte
        /// vendor_info and the 396-byte plain_vendor_info. Resizing any of them shifts this value
        /// in the marshaled bytes.
        /// </summary>
        public Int32 structSz;
    }

    /// <summary>
    /// This variant is field-for-field the same as CodeT830 except that site_lic_info uses 41-byte
    /// String4_823 elements instead of 65-byte String4. Compared with CodeT, vendor_info and
    /// plain_vendor_info are both 512 bytes here, and vm_detection and structSz are absent.
    /// Marshaling a buffer laid out for one variant into another therefore misreads every field
    /// from the first difference onward.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct CodeT823
    {
        public Int32 code_type;
        public Int32 additive;
        public Int32 client_server_lock_mode;
        public Int32 holding_crit;
        public Int32 sharing_crit;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public Int32[] server_locking_crit1;

        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public Int32[] server_locking_crit2;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst =  (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public Int32[] client_locking_crit;

        public Int32 standalone_flag;
        public Int32 out_lic_type;
        public Int32 clock_tamper_flag;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 513)]
        public String feature_name;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 513)]
        public String feature_version;

        public Int32 birth_day;
        public Int32 birth_month;
        public Int32 birth_year;

        public Int32 death_day;
        public Int32 death_month;
        public Int32 death_year;

        public Int32 num_servers;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public String1[] server_lock_info1;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public String1[] server_lock_info2;

        // 8 changes
        public Int32 num_nl_clients;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String2[] nl_client_lock_info;

        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_NUM_FEATURES)]
        public Int32[] num_keys;

        // 8 changes
        public Int32 soft_limit;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public Int32[] keys_per_node;

        public Int32 num_subnets;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String4_823[] site_lic_info;

        public Int32 share_limit;
        public Int32 key_life_units;
        public Int32 key_lifetime;
        public Int32 key_hold_units;
        public Int32 key_holdtime;

        //8 changes
        public Int32 num_secrets;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String3[] secrets;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLScg_MAX_VENINFOLEN + 1)]
        public String vendor_info;  // used to be in 830 
        public Int32 licType;
        public Int32 trialDaysCount;
        public Int32 use_auth_code;
        public Int32 numeric_type;

        /// <summary>
        /// With Pack = 4 this 8-byte field needs only 4-byte alignment, matching its placement in
        /// the other two variants.
        /// </summary>
        public long conversion_time;

        public Int32 isRedundant;  // used in 830
        public Int32 majority_rule;     // used in 830
        public Int32 isCommuter; // 840
        public Int32 commuter_max_checkout_days;  // 840
        public Int32 log_encrypt_level; // 840

        // 840 changes
        public Int32 elan_key_flag;

        // v8.5 changes
        public Int32 vendor_code;
        public Int32 version_num;
        public Int32 licensing_crit;

        public Int32 meter_value;

        // 850 changes
        public Int32 num_features;

        public Int32 key_type; // floating or not

        // 8 changes
        public Int32 capacity_flag;
        public Int32 capacity_units;
        public Int32 capacity;

        // 8 changes
        public Int32 grace_period_flag;
        public Int32 grace_period_calendar_days;
        public Int32 grace_period_elapsed_hours;

        // 8 changes
        public Int32 overdraft_flag;
        public Int32 overdraft_hours;
        public Int32 overdraft_users;
        public Int32 overdraft_users_isPercent;

        // knox changes
        public Int32 local_request_lockcrit_flag;
        public Int32 local_request_lockcrit_required;
        public Int32 local_request_lockcrit_float;
        public Int32 local_request_lockcrit_min_num;

        public Int32 trial_elapsed_hours;

        public Int32 trial_execution_count;


        /// <summary>
        /// This buffer is 512 bytes (VLScg_MAX_VENINFOLEN + 1), while CodeT's equivalent is 396.
        /// Because it is the final field, the difference changes only the total struct size and no
        /// other offset.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLScg_MAX_VENINFOLEN + 1)]
        public String plain_vendor_info;
    }


    /// <summary>
    /// This variant matches CodeT823 except for the 65-byte site_lic_info elements. With 7 elements
    /// that is 455 bytes instead of 287; both are padded to a 4-byte boundary, to 456 and 288. As a
    /// result, share_limit and every later field sit 168 bytes further into the struct than in
    /// CodeT823.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct CodeT830
    {
        public Int32 code_type;
        public Int32 additive;
        public Int32 client_server_lock_mode;
        public Int32 holding_crit;
        public Int32 sharing_crit;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public Int32[] server_locking_crit1;

        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public Int32[] server_locking_crit2;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public Int32[] client_locking_crit;

        public Int32 standalone_flag;
        public Int32 out_lic_type;
        public Int32 clock_tamper_flag;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 513)]
        public String feature_name;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 513)]
        public String feature_version;

        public Int32 birth_day;
        public Int32 birth_month;
        public Int32 birth_year;

        public Int32 death_day;
        public Int32 death_month;
        public Int32 death_year;

        public Int32 num_servers;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public String1[] server_lock_info1;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_SERVER_LOCK)]
        public String1[] server_lock_info2;

        // 8 changes
        public Int32 num_nl_clients;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String2[] nl_client_lock_info;

        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_NUM_FEATURES)]
        public Int32[] num_keys;

        // 8 changes
        public Int32 soft_limit;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public Int32[] keys_per_node;

        public Int32 num_subnets;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String4[] site_lic_info;

        public Int32 share_limit;
        public Int32 key_life_units;
        public Int32 key_lifetime;
        public Int32 key_hold_units;
        public Int32 key_holdtime;

        //8 changes
        public Int32 num_secrets;

        //8 changes
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.RMS_MAX_NUM_CLIENT_LOCK)]
        public String3[] secrets;

        // 8 changes
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLScg_MAX_VENINFOLEN + 1)]
        public String vendor_info;  // used to be in 830 
        public Int32 licType;
        public Int32 trialDaysCount;
        public Int32 use_auth_code;
        public Int32 numeric_type;

        public long conversion_time;

        public Int32 isRedundant;  // used in 830
        public Int32 majority_rule;     // used in 830
        public Int32 isCommuter; // 840
        public Int32 commuter_max_checkout_days;  // 840
        public Int32 log_encrypt_level; // 840

        // 840 changes
        public Int32 elan_key_flag;

        // v8.5 changes
        public Int32 vendor_code;
        public Int32 version_num;
        public Int32 licensing_crit;

        public Int32 meter_value;

        // 850 changes
        public Int32 num_features;

        public Int32 key_type; // floating or not

        // 8 changes
        public Int32 capacity_flag;
        public Int32 capacity_units;
        public Int32 capacity;

        // 8 changes
        public Int32 grace_period_flag;
        public Int32 grace_period_calendar_days;
        public Int32 grace_period_elapsed_hours;

        // 8 changes
        public Int32 overdraft_flag;
        public Int32 overdraft_hours;
        public Int32 overdraft_users;
        public Int32 overdraft_users_isPercent;

        // knox changes
        public Int32 local_request_lockcrit_flag;
        public Int32 local_request_lockcrit_required;
        public Int32 local_request_lockcrit_float;
        public Int32 local_request_lockcrit_min_num;

        public Int32 trial_elapsed_hours;

        public Int32 trial_execution_count;


        /// <summary>
        /// Holds 512 bytes including the terminator; being last, its size sets the struct's tail.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLScg_MAX_VENINFOLEN + 1)]
        public String plain_vendor_info;

    }

    /// <summary>
    /// Because the enclosing struct uses CharSet.Ansi, each char in the array is marshaled as one
    /// byte. The struct's only member is byte-sized, so its alignment stays 1 despite Pack = 4, and
    /// an 11-element array of it occupies 11 × 17 = 187 contiguous bytes. The field that follows is
    /// then padded up to the next 4-byte boundary.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct String1
    {
        /// <summary>
        /// 17 elements, one more than VLScg_MAX_SERVER_LOCK_INFO_LEN. It is a char array, not a
        /// string, so the marshaler copies all 17 bytes as they are and adds no terminator
        /// handling.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_SERVER_LOCK_INFO_LEN + 1)]
        public char[] value;
    }

    /// <summary>
    /// Same shape as String1: 17 one-byte characters, from VLScg_MAX_NL_CLIENT_INFO_LEN + 1. Seven
    /// of them (119 bytes) form nl_client_lock_info.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct String2
    {
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_NL_CLIENT_INFO_LEN + 1)]
        public char[] value;
    }

    /// <summary>
    /// 17 one-byte characters from VLScg_MAX_SECRET_LEN + 1. The secrets arrays hold 7 of these
    /// inline.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct String3
    {
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_SECRET_LEN + 1)]
        public char[] value;
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct String4
    {
        /// <summary>
        /// The 65 is a literal, not derived from a constant, so it stays fixed if any constant is
        /// edited. It is the element size that separates CodeT and CodeT830 from CodeT823.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 65)]
        public char[] value;
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct String4_823
    {
        /// <summary>
        /// 41 bytes from VLScg_MAX_SUBNET_INFO_LEN + 1. Used only by CodeT823's site_lic_info, and
        /// that is the sole layout difference between CodeT823 and CodeT830.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = (int)Constants.Constants.VLScg_MAX_SUBNET_INFO_LEN + 1)]
        public char[] value;
    }

    /// <summary>
    /// Every member is a UInt32 or an inline ANSI string, so the layout is fixed. struct_size is at
    /// 0 and time_stamp at 4, the 64-byte names are at 8 and 72, and the six counters run from 136
    /// to 159. server_locking_info takes 250 bytes from 160, ending at 410, and the struct rounds
    /// up to 412 bytes. Each 64-byte name holds at most 63 characters plus the null.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 4)]
    public struct VLSrevocationTicketInfoT
    {
        // Total size of the structure
        public UInt32 struct_size;

        // Date and time as per GMT timezone on the vendor server, needed to verify signature
        public UInt32 time_stamp;

        // Teature name as specified in vlsGenCode
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLS_MAXFEALEN)]
        public String feature_name;

        // Feature Version as specified in vlsGenCode
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLS_MAXFEALEN)]
        public String feature_version;

        // As specified in vlsGenCode 
        public UInt32 capacity;

        // hard limit specified on the base license
        public UInt32 base_license_hard_limit;

        // How many licenses have been revoked when this Revocation Ticket has been applied to the license file
        public UInt32 number_licenses_revoked;

        // How many licenses have been revoked in total on that License File
        public UInt32 total_number_licenses_revoked;

        // How many capacity units have been revoked, must be sum of capacities of 
        // revoked licensed
        public UInt32 capacity_revoked;

        // server locking criteria requested in the Revocation Ticket 
        public UInt32 server_locking_criteria;

        // server locking info requestedin the Revocation Ticket.
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = (int)Constants.Constants.VLS_MAXSRVLOCKLEN)]
        public String server_locking_info;
    }

    /// <summary>
    /// Pack = 8 lets IntPtr fields take their natural alignment, so the layout depends on process
    /// bitness. In a 64-bit process each UInt32 that comes before a pointer gets 4 padding bytes:
    /// pucTransactionId lands at 8, locking_info at 24, pvRevokeInfoArray at 56 and unused2 at 80,
    /// for a total of 88 bytes. In a 32-bit process every field is 4 bytes, so the struct is 44
    /// bytes with no padding.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 8)]
    public struct VRT_REVOKE_TICKET_INFO
    {
        public UInt32 struct_size;

        /// <summary>
        /// The IntPtr fields carry raw addresses only. Marshaling this struct copies the address
        /// values but not the data they point to, so that memory has to be allocated, kept alive
        /// and freed separately for as long as native code reads through these pointers.
        /// </summary>
        public IntPtr pucTransactionId;

        public UInt32 locking_criteria;

        public IntPtr locking_info;

        public UInt32 time_stamp;

        public IntPtr pucCustomDefined;

        public UInt32 ulCustomDefinedLength;

        /// <summary>
        /// Like the other IntPtr members, this address takes 8 bytes and sits on an 8-byte boundary
        /// in a 64-bit process, or 4 bytes in a 32-bit one. The count in the next field is a
        /// separate UInt32 that the marshaler does not relate to the pointed-to memory.
        /// </summary>
        public IntPtr pvRevokeInfoArray;

        public UInt32 ulRevokeInfoArraySize;

        public IntPtr unused1;

        public UInt32 unused2;
    }
}
