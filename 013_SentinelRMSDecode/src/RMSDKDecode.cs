/*
 * Wraps each native decode call in a method that turns a nonzero return code into an
 * RMSLicenseDecodeException whose message ends with the wrapper's name. For handle-taking calls,
 * the error text comes from the native library through GetErrorMsgString, using the same handle
 * that VLScgInitialize filled. For the calls that return a CodeT, the native library's file
 * version decides which struct layout is passed, and CopyCodeT moves the result into the caller's
 * CodeT. Other exceptions thrown inside the try blocks are rewrapped with code 501, or with the
 * native code if one was already returned.
 */
using System;
using System.Diagnostics;
using System.Text;

using SentinelRMSDecode.Structs;
using SentinelRMSDecode.RMSException;
using SentinelRMSDecode.Interface;

namespace SentinelRMSDecode
{
    /// <summary>
    /// Holds no fields; all state lives in the native handle that callers pass in.
    /// </summary>
    public class RMSDKDecode
    {
        /// <summary>
        /// A nonzero native code reaches the caller only as an exception, so a normal return always
        /// yields 0.
        /// </summary>
        public uint VLScgInitialize(ref int iHandle)
        {
            // Starts at 0 so the general catch can tell whether the native call returned a code
            // before the failure: a nonzero value is kept, and zero maps to 501.
            uint rtn = 0;

            try
            {
                rtn = LSDecodeAPI.VLScgInitialize(ref iHandle);

                // The throw lands in the catch just below, which rebuilds the exception with
                // ":VLScgInitialize" appended; native text "X" becomes "X:VLScgInitialize". If
                // GetErrorMsgString throws instead, its exception, already ending in
                // ":VLScgGetErrorMessage", takes the same route and carries the lookup's code
                // rather than rtn.
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, GetErrorMsgString(iHandle));

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {
                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgInitialize");
            }
            catch (Exception e)
            {
                // Reached by exceptions other than RMSLicenseDecodeException, such as
                // DllNotFoundException or EntryPointNotFoundException from the marshaler; the
                // message keeps the full ToString text, stack trace included.
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgInitialize");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgInitialize");
            }
        }

        /// <summary>
        /// Chooses the CodeT layout from the library version. Major 8 with minor below 3 uses
        /// CodeT823, 8.3 uses CodeT830, and every other version, such as 7.x or 9.0, passes codep
        /// itself. For example, a file version of 8.2.x gives major 8 and minor 2, which selects
        /// CodeT823.
        /// </summary>
        public uint VLScgReset(int iHandle, ref CodeT codep)
        {
            bool is_version_831 = false;
            bool is_version_830 = false;

            // Runs before the try, so a missing library file surfaces as FileNotFoundException and
            // not as RMSLicenseDecodeException.
            FileVersionInfo lib_info = LSDecodeAPI.GetLibVersion();
            uint rtn = 0;

            try
            {
                // Only major and minor are compared; build and revision are ignored, so 8.3.0 and
                // 8.3.5 take the same path.
                if (lib_info.FileMajorPart == 8 && lib_info.FileMinorPart < 3)
                {
                    is_version_831 = true;
                }
                else if (lib_info.FileMajorPart == 8 && lib_info.FileMinorPart == 3)
                {
                    is_version_830 = true;
                }
                
                if(is_version_831)
                {
                    // The native code fills a fresh struct, so codep's incoming contents never
                    // reach native code on this path; codep gets the result only through
                    // CopyCodeT.
                    CodeT823 param = new CodeT823();
                    rtn = LSDecodeAPI.VLScgReset(iHandle, ref param);
                    // The copy runs before rtn is checked, so codep is overwritten even when the
                    // native call reports an error.
                    this.CopyCodeT(ref codep, param);
                }
                else if (is_version_830)
                {
                    CodeT830 param = new CodeT830();
                    rtn = LSDecodeAPI.VLScgReset(iHandle, ref param);
                    this.CopyCodeT(ref codep, param);
                }
                else
                {
                    // Here the caller's codep is handed to native code directly and updated in
                    // place.
                    rtn = LSDecodeAPI.VLScgReset(iHandle, ref codep);
                }
                

                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, GetErrorMsgString(iHandle));

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {
                // Same rewrapping as VLScgInitialize; a native message "X" leaves here as
                // "X:VLScgReset".
                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgReset");
            }
            catch (Exception e)
            {
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgReset");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgReset");
            }
        }

        /// <summary>
        /// On failure, the error text is fetched with whatever value the native call left in
        /// iHandle, since it is passed by ref.
        /// </summary>
        public uint VLScgCleanup(ref int iHandle)
        {
            uint rtn = 0;

            try
            {
                rtn = LSDecodeAPI.VLScgCleanup(ref iHandle);

                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, GetErrorMsgString(iHandle));

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {

                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgCleanup");
            }
            catch (Exception e)
            {
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgCleanup");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgCleanup");
            }
        }

        /// <summary>
        /// Uses the same version-based layout choice as VLScgReset; lic_string and
        /// lic_string_length are passed through unchanged on every path, and only the struct type
        /// differs.
        /// </summary>
        public uint VLScgDecodeLicenseExt(int iHandle, string AnyLicenseString, StringBuilder lic_string,
            ref int lic_string_length, ref CodeT codep)
        {
            bool is_version_831 = false;
            bool is_version_830 = false;

            // The version is read before the argument checks, so a missing library file is
            // reported ahead of a null lic_string.
            FileVersionInfo lib_info = LSDecodeAPI.GetLibVersion();
            if(lib_info.FileMajorPart == 8 && lib_info.FileMinorPart < 3)
            {
                is_version_831 = true;
            }
            else if(lib_info.FileMajorPart == 8 && lib_info.FileMinorPart == 3)
            {
                is_version_830 = true;
            }
            //Check is Null
            if (lic_string == null)
            {
                throw new RMSLicenseDecodeException(500u,
                    "Error[500]: API called with null value for parameter license_string" +
                        ":VLScgDecodeLicenseExt");
            }

            // Only negative lengths are rejected; zero is passed through to native code.
            if (lic_string_length < 0)
            {
                throw new RMSLicenseDecodeException(500u,
                    "Error[500]: API called with null value for parameter lic_string_length" +
                        ":VLScgDecodeLicenseExt");
            }

            uint rtn = 0;

            try
            {
                if (is_version_831)
                {
                    CodeT823 param = new CodeT823();
                    rtn = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string,
                                             ref lic_string_length, ref param);
                    // As in VLScgReset, the copy into codep happens before rtn is checked.
                    this.CopyCodeT(ref codep, param);
                }
                else if (is_version_830)
                {
                    CodeT830 param = new CodeT830();
                    rtn = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string,
                                             ref lic_string_length, ref param);
                    this.CopyCodeT(ref codep, param);
                }
                else
                {
                    rtn = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string,
                                             ref lic_string_length, ref codep);
                }



                // The native length written back through lic_string_length reaches the caller even
                // when this throws, because the parameter is by ref.
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, GetErrorMsgString(iHandle));

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {

                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgDecodeLicenseExt");
            }
            catch (Exception e)
            {
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgDecodeLicenseExt");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgDecodeLicenseExt");
            }
        }


        /// <summary>
        /// Copies field by field because CodeT823 and CodeT are distinct struct types, which C#
        /// cannot assign to each other.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT823 code823)
        {
            codeP.additive = code823.additive;
            codeP.birth_day = code823.birth_day;
            codeP.birth_month = code823.birth_month;
            codeP.birth_year = code823.birth_year;
            codeP.capacity = code823.capacity;
            codeP.capacity_flag = code823.capacity_flag;
            codeP.capacity_units = code823.capacity_units;
            codeP.client_locking_crit = code823.client_locking_crit;
            codeP.client_server_lock_mode = code823.client_server_lock_mode;
            codeP.clock_tamper_flag = code823.clock_tamper_flag;
            codeP.code_type = code823.code_type;
            codeP.commuter_max_checkout_days = code823.commuter_max_checkout_days;
            codeP.conversion_time = code823.conversion_time;
            codeP.death_day = code823.death_day;
            codeP.death_month = code823.death_month;
            codeP.death_year = code823.death_year;
            codeP.elan_key_flag = code823.elan_key_flag;
            codeP.feature_name = code823.feature_name;
            codeP.feature_version = code823.feature_version;
            codeP.grace_period_calendar_days = code823.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = code823.grace_period_elapsed_hours;
            codeP.grace_period_flag = code823.grace_period_flag;
            codeP.holding_crit = code823.holding_crit;
            codeP.isCommuter = code823.isCommuter;
            codeP.isRedundant = code823.isRedundant;
            codeP.key_hold_units = code823.key_hold_units;
            codeP.key_holdtime = code823.key_holdtime;
            codeP.key_life_units = code823.key_life_units;
            codeP.key_lifetime = code823.key_lifetime;
            codeP.key_type = code823.key_type;
            codeP.keys_per_node = code823.keys_per_node;
            codeP.licensing_crit = code823.licensing_crit;
            codeP.licType = code823.licType;
            codeP.local_request_lockcrit_flag = code823.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = code823.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = code823.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = code823.local_request_lockcrit_required;
            codeP.log_encrypt_level = code823.log_encrypt_level;
            codeP.majority_rule = code823.majority_rule;
            codeP.meter_value = code823.meter_value;
            codeP.nl_client_lock_info = code823.nl_client_lock_info;
            codeP.num_features = code823.num_features;
            codeP.num_keys = code823.num_keys;
            codeP.num_nl_clients = code823.num_nl_clients;
            codeP.num_secrets = code823.num_secrets;
            codeP.num_servers = code823.num_servers;
            codeP.num_subnets = code823.num_subnets;
            codeP.numeric_type = code823.numeric_type;
            codeP.out_lic_type = code823.out_lic_type;
            codeP.overdraft_flag = code823.overdraft_flag;
            codeP.overdraft_hours = code823.overdraft_hours;
            codeP.overdraft_users = code823.overdraft_users;
            codeP.overdraft_users_isPercent = code823.overdraft_users_isPercent;
            codeP.plain_vendor_info = code823.plain_vendor_info;

            codeP.secrets = code823.secrets;

            codeP.server_lock_info1 = code823.server_lock_info1;
            codeP.server_lock_info2 = code823.server_lock_info2;
            codeP.server_locking_crit1 = code823.server_locking_crit1;
            codeP.server_locking_crit2 = code823.server_locking_crit2;
            codeP.share_limit = code823.share_limit;
            codeP.sharing_crit = code823.sharing_crit;

            // Allocates a new array and copies each element's value; when the source array is
            // null, codeP keeps whatever site_lic_info it already held. Every other field is a
            // plain assignment.
            if (code823.site_lic_info != null)
            {
                codeP.site_lic_info = new String4[code823.site_lic_info.Length];
                for (int i = 0; i < code823.site_lic_info.Length; i++)
                {
                    codeP.site_lic_info[i].value = code823.site_lic_info[i].value;
                }
            }

            codeP.soft_limit = code823.soft_limit;
            codeP.standalone_flag = code823.standalone_flag;
            codeP.trial_elapsed_hours = code823.trial_elapsed_hours;
            codeP.trial_execution_count = code823.trial_execution_count;
            codeP.trialDaysCount = code823.trialDaysCount;
            codeP.use_auth_code = code823.use_auth_code;
            codeP.vendor_code = code823.vendor_code;
            codeP.vendor_info = code823.vendor_info;
            codeP.version_num = code823.version_num;
        }

        /// <summary>
        /// Mirrors the CodeT823 overload field for field, so a field added to CodeT has to be added
        /// in both methods.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT830 codeT)
        {
            codeP.additive = codeT.additive;
            codeP.birth_day = codeT.birth_day;
            codeP.birth_month = codeT.birth_month;
            codeP.birth_year = codeT.birth_year;
            codeP.capacity = codeT.capacity;
            codeP.capacity_flag = codeT.capacity_flag;
            codeP.capacity_units = codeT.capacity_units;
            codeP.client_locking_crit = codeT.client_locking_crit;
            codeP.client_server_lock_mode = codeT.client_server_lock_mode;
            codeP.clock_tamper_flag = codeT.clock_tamper_flag;
            codeP.code_type = codeT.code_type;
            codeP.commuter_max_checkout_days = codeT.commuter_max_checkout_days;
            codeP.conversion_time = codeT.conversion_time;
            codeP.death_day = codeT.death_day;
            codeP.death_month = codeT.death_month;
            codeP.death_year = codeT.death_year;
            codeP.elan_key_flag = codeT.elan_key_flag;
            codeP.feature_name = codeT.feature_name;
            codeP.feature_version = codeT.feature_version;
            codeP.grace_period_calendar_days = codeT.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = codeT.grace_period_elapsed_hours;
            codeP.grace_period_flag = codeT.grace_period_flag;
            codeP.holding_crit = codeT.holding_crit;
            codeP.isCommuter = codeT.isCommuter;
            codeP.isRedundant = codeT.isRedundant;
            codeP.key_hold_units = codeT.key_hold_units;
            codeP.key_holdtime = codeT.key_holdtime;
            codeP.key_life_units = codeT.key_life_units;
            codeP.key_lifetime = codeT.key_lifetime;
            codeP.key_type = codeT.key_type;
            codeP.keys_per_node = codeT.keys_per_node;
            codeP.licensing_crit = codeT.licensing_crit;
            codeP.licType = codeT.licType;
            codeP.local_request_lockcrit_flag = codeT.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = codeT.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = codeT.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = codeT.local_request_lockcrit_required;
            codeP.log_encrypt_level = codeT.log_encrypt_level;
            codeP.majority_rule = codeT.majority_rule;
            codeP.meter_value = codeT.meter_value;
            codeP.nl_client_lock_info = codeT.nl_client_lock_info;
            codeP.num_features = codeT.num_features;
            codeP.num_keys = codeT.num_keys;
            codeP.num_nl_clients = codeT.num_nl_clients;
            codeP.num_secrets = codeT.num_secrets;
            codeP.num_servers = codeT.num_servers;
            codeP.num_subnets = codeT.num_subnets;
            codeP.numeric_type = codeT.numeric_type;
            codeP.out_lic_type = codeT.out_lic_type;
            codeP.overdraft_flag = codeT.overdraft_flag;
            codeP.overdraft_hours = codeT.overdraft_hours;
            codeP.overdraft_users = codeT.overdraft_users;
            codeP.overdraft_users_isPercent = codeT.overdraft_users_isPercent;
            codeP.plain_vendor_info = codeT.plain_vendor_info;

            codeP.secrets = codeT.secrets;

            codeP.server_lock_info1 = codeT.server_lock_info1;
            codeP.server_lock_info2 = codeT.server_lock_info2;
            codeP.server_locking_crit1 = codeT.server_locking_crit1;
            codeP.server_locking_crit2 = codeT.server_locking_crit2;
            codeP.share_limit = codeT.share_limit;
            codeP.sharing_crit = codeT.sharing_crit;

            // Same null rule as the CodeT823 overload: a null source leaves codeP.site_lic_info
            // untouched.
            if (codeT.site_lic_info != null)
            {
                codeP.site_lic_info = new String4[codeT.site_lic_info.Length];
                for (int i = 0; i < codeT.site_lic_info.Length; i++)
                {
                    codeP.site_lic_info[i].value = codeT.site_lic_info[i].value;
                }
            }

            codeP.soft_limit = codeT.soft_limit;
            codeP.standalone_flag = codeT.standalone_flag;
            codeP.trial_elapsed_hours = codeT.trial_elapsed_hours;
            codeP.trial_execution_count = codeT.trial_execution_count;
            codeP.trialDaysCount = codeT.trialDaysCount;
            codeP.use_auth_code = codeT.use_auth_code;
            codeP.vendor_code = codeT.vendor_code;
            codeP.vendor_info = codeT.vendor_info;
            codeP.version_num = codeT.version_num;
        }

        /// <summary>
        /// A nonzero code is raised with an empty message, so the final text is just
        /// ":VLScgGetErrorMessage"; calling GetErrorMsgString here would re-enter this method.
        /// </summary>
        public uint VLScgGetErrorMessage(int iHandle, StringBuilder MsgBuffer, int size)
        {
            // Checked outside the try, so this exception goes to the caller with its message
            // unchanged.
            if (MsgBuffer == null)
            {
                throw new RMSLicenseDecodeException(500u,
                    "Error[500]: API called with null value for parameter buffer" +
                        ":VLScgGetErrorMessage");
            }

            uint rtn = 0;

            try
            {
                rtn = LSDecodeAPI.VLScgGetErrorMessage(iHandle, MsgBuffer, size);

                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, "");

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {

                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgGetErrorMessage");
            }
            catch (Exception e)
            {
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgGetErrorMessage");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgGetErrorMessage");
            }
        }
        /// <summary>
        /// Uses a fixed 1024-character buffer that matches the size passed to native code; the
        /// result is whatever text the native call left in the buffer.
        /// </summary>
        private string GetErrorMsgString(int handle)
        {
            StringBuilder MsgBuffer = new StringBuilder(1024);
            uint rtn;

            try
            {
                // A nonzero code has already thrown inside VLScgGetErrorMessage, so the value
                // stored in rtn is never read.
                rtn = VLScgGetErrorMessage(handle, MsgBuffer, 1024);
            }
            catch (RMSLicenseDecodeException rtnEx)
            {
                // The exception goes to the calling wrapper's catch, which appends that wrapper's
                // name after ":VLScgGetErrorMessage".
                throw rtnEx;
            }

            return MsgBuffer.ToString();
        }
        /// <summary>
        /// Takes no handle, so there is none to look up error text with; a failure carries only the
        /// native code and the message ":VLScgDecodeLicenseRevocationTicket".
        /// </summary>
        public uint VLScgDecodeLicenseRevocationTicket(string RevocationTicketBuffer, int RevocationTicketBufferSz, string SecretKey, int SecretKeyLength, ref VLSrevocationTicketInfoT RevocationTicket)
        {
            uint rtn = 0;

            try
            {
                rtn = LSDecodeAPI.VLScgDecodeLicenseRevocationTicket(RevocationTicketBuffer, RevocationTicketBufferSz, SecretKey, SecretKeyLength, ref RevocationTicket);

                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, "");

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {

                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgDecodeLicenseRevocationTicket");
            }
            catch (Exception e)
            {
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgDecodeLicenseRevocationTicket");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgDecodeLicenseRevocationTicket");
            }
        }
        /// <summary>
        /// Calls the native routine once when revocation_ticket_buffer is null and twice otherwise.
        /// The extra call supplies the struct_size that the second call receives.
        /// </summary>
        public uint VLScgDecodeLicenseRevocationTicketExt(string license_revocation_ticket_buffer_old,
            int license_revocation_ticket_buffer_old_size, byte[] revocation_ticket_buffer,
             uint revocation_ticket_buffer_size, string secret_key, int secret_key_length,
            ref VLSrevocationTicketInfoT license_revocation_ticket_old,
            ref VRT_REVOKE_TICKET_INFO revocation_ticket)
        {
            uint rtn = 0;
            try
            {
                // param0 fills the native parameter named unused; param1 receives the ticket size
                // through pulRevocation_ticket_size.
                uint param0 = 0;    
                uint param1 = 0;    

                // With a null byte array, a single call is made and struct_size is left as the
                // caller set it.
                if(revocation_ticket_buffer == null)
                {
                    rtn = LSDecodeAPI.VLScgDecodeLicenseRevocationTicketExt(license_revocation_ticket_buffer_old,
                       license_revocation_ticket_buffer_old_size, revocation_ticket_buffer,
                       revocation_ticket_buffer_size, secret_key, secret_key_length,
                       ref license_revocation_ticket_old,
                       ref revocation_ticket,
                       ref param1, ref param0);
                }
                else
                {
                     // This call's return code is overwritten by the next call; its role is to
                     // fill param1, which becomes struct_size for the second call.
                     rtn = LSDecodeAPI.VLScgDecodeLicenseRevocationTicketExt(license_revocation_ticket_buffer_old,
                        license_revocation_ticket_buffer_old_size, revocation_ticket_buffer,
                        revocation_ticket_buffer_size, secret_key, secret_key_length,
                        ref license_revocation_ticket_old,
                        ref revocation_ticket,
                        ref param1, ref param0);
                    // For example, if the first call writes 200 into param1, the second call sees
                    // struct_size 200 and also receives param1 as 200.
                    revocation_ticket.struct_size = param1;
                    rtn = LSDecodeAPI.VLScgDecodeLicenseRevocationTicketExt(license_revocation_ticket_buffer_old,
                        license_revocation_ticket_buffer_old_size, revocation_ticket_buffer,
                        revocation_ticket_buffer_size, secret_key, secret_key_length,
                        ref license_revocation_ticket_old,
                        ref revocation_ticket,
                        ref param1, ref param0);
                }

                // Only the last native call decides success, and a failure carries an empty native
                // message, as in VLScgDecodeLicenseRevocationTicket.
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, "");

                return rtn;
            }
            catch (RMSLicenseDecodeException rtnEx)
            {

                throw new RMSLicenseDecodeException(rtnEx.getErrorCode(),
                    rtnEx.getErrorMessage() + ":" + "VLScgDecodeLicenseRevocationTicketExt");
            }
            catch (Exception e)
            {
                if (rtn != 0)
                    throw new RMSLicenseDecodeException(rtn, e.ToString() + ":VLScgDecodeLicenseRevocationTicketExt");
                else
                    throw new RMSLicenseDecodeException(501u, e.ToString() + ":VLScgDecodeLicenseRevocationTicketExt");
            }
        }
    }
}
