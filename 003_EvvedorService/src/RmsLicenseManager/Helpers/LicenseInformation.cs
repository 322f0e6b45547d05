/*
 * Wraps one Sentinel RMS feature record and its accompanying license records, and exposes them
 * through the LicenseInformationBase properties. Most getters read the feature struct again on
 * every access and keep no cache. ExpirationDate, ExpiresString and LicenseModelSummary derive
 * their results each time from the trial state, the activation date fixed at construction, and the
 * current clock. LicenseHash goes through LicenseInfo, which refreshes _licenseInfo either from
 * the array or, when the array does not hold exactly one entry, from a new SDK query.
 * ExpiresString reads _licenseInfo but never refreshes it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using Evvedor.Service.Constants;
using SentinelRMSCore;
using SentinelRMSCore.Structs;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.RmsLicenseManager.Helpers;

public class LicenseInformation : LicenseInformationBase
{
    /// <summary>
    /// The lic_type value that marks a trial; IsTrial, ExpirationDate, ExpiresString and
    /// LicenseModelSummary all branch on it.
    /// </summary>
    private const int VLS_LIC_TYPE_TRIAL = 1;

    /// <summary>
    /// Trial start used for trial end dates; set once in the constructor, from the supplied
    /// activation date or else from the feature's birth_day.
    /// </summary>
    public readonly DateTime VlsActivationDate;
    private readonly VLSFeatureInfo _vlsFeatureInfo;
    /// <summary>
    /// Last record loaded by GetLicenseInfo; only the LicenseInfo getter causes it to change.
    /// </summary>
    private VLSlicenseInfo _licenseInfo;
    /// <summary>
    /// Records passed in at construction; ExpiresString filters them by feature name and version,
    /// and GetLicenseInfo uses the entry directly when there is exactly one.
    /// </summary>
    private VLSlicenseInfo[] lstlicenseInfos;

    public LicenseInformation(VLSFeatureInfo vlsFeatureInfo, string activationDate, VLSlicenseInfo[] licenseInfo)
    {
        _vlsFeatureInfo = vlsFeatureInfo;
        lstlicenseInfos = licenseInfo;
        // Parses with the invariant culture. A null, empty or unparseable string falls back to
        // birth_day read as a UTC Unix timestamp, so VlsActivationDate is always assigned.
        if (String.IsNullOrEmpty(activationDate) || !DateTime.TryParse(activationDate,
            CultureInfo.InvariantCulture, DateTimeStyles.None,
            out VlsActivationDate))
            VlsActivationDate = CLCHelper.ConvertFromUnixTimestampToUtc(_vlsFeatureInfo.birth_day);
    }

    /// <summary>
    /// Values reported in trial_current_status; the switches cast them to int to compare.
    /// </summary>
    private enum VLS_TRIAL_STATES
    {
        VLS_TRIAL_CALENDAR_NOSTART = 0,
        VLS_TRIAL_CALENDAR_STARTED = 1,
        VLS_TRIAL_EXPIRED = 2
    }

    public override string Aid { get; set; }

    /// <summary>
    /// Flags read from the struct here and below are true only when the field is 1; any other value
    /// reads as false.
    /// </summary>
    public override bool AllowVM
    {
        get { return _vlsFeatureInfo.vm_detection == 1; }
    }

    public override bool EnforceMajorityRule
    {
        get { return _vlsFeatureInfo.majority_rule == 1; }
    }

    public override DateTime ExpirationDate
    {
        get
        {
            var dtExpires = CLCHelper.ConvertFromUnixTimestampToLocalTime(_vlsFeatureInfo.death_day);
            // For a non-trial license whose death_day is 0 or a negative value other than -1, this
            // local-to-UTC conversion is the final result.
            var expDateTimeUtc = dtExpires.ToUniversalTime();
            // A trial end is the last second of day trial_days_count counted from activation. With
            // activation on day 1 and a count of 30, AddDays(29) gives 23:59:59 on day 30.
            if (_vlsFeatureInfo.lic_type == VLS_LIC_TYPE_TRIAL)
            {
                DateTime expDateTime = dtExpires;
                var startDate = VlsActivationDate.ToLocalTime();
                switch (_vlsFeatureInfo.trial_current_status)
                {
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_CALENDAR_NOSTART: //calendar-based trial yet to be executed
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_CALENDAR_STARTED:
                        // Unstarted and running calendar trials take the computed end only while
                        // calendar days remain; otherwise dtExpires stays the end.
                        if (_vlsFeatureInfo.trial_calendar_period_left > 0)
                            expDateTime = new DateTime(startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Year,
                                startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Month,
                                startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Day, 23, 59, 59);
                        break;
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_EXPIRED:
                        expDateTime = new DateTime(startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Year,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Month,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Day, 23, 59, 59);
                        // An exhausted trial whose computed end still lies ahead is pushed into
                        // the past. If activation itself is in the future, the end becomes
                        // 23:59:59 yesterday; otherwise it becomes 23:59:59 on the day before
                        // activation.
                        if (expDateTime > DateTime.Now)
                        {
                            if (startDate > DateTime.Now) //trial tamper (6)
                            {
                                expDateTime = new DateTime(DateTime.Today.AddDays(-1).Year,
                                    DateTime.Today.AddDays(-1).Month,
                                    DateTime.Today.AddDays(-1).Day, 23, 59, 59);
                                break;
                            }
                            expDateTime = new DateTime(startDate.AddDays(-1).Date.Year, startDate.AddDays(-1).Date.Month,
                                startDate.AddDays(-1).Date.Day, 23, 59, 59);
                        }
                        break;
                    // Any other trial status takes the computed end unconditionally.
                    default:
                        expDateTime = new DateTime(startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Year,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Month,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Day, 23, 59, 59);
                        break;
                }

                // With death_day -1 the trial end stands alone; otherwise the earlier of the hard
                // expiry and the trial end is returned, in UTC.
                if (_vlsFeatureInfo.death_day == -1) //never expires
                    expDateTimeUtc = expDateTime.ToUniversalTime();
                else
                    expDateTimeUtc = dtExpires < expDateTime ? dtExpires.ToUniversalTime() : expDateTime.ToUniversalTime();
            }
            else
            {
                // Non-trial -1 and positive timestamps are converted straight to UTC.
                if (_vlsFeatureInfo.death_day == -1 || _vlsFeatureInfo.death_day > 0) //never expires
                    expDateTimeUtc = CLCHelper.ConvertFromUnixTimestampToUtc(_vlsFeatureInfo.death_day);
            }

            return expDateTimeUtc;
        }
    }

    public override string ExpiresString
    {
        get
        {
            // The result is a Unix timestamp string, "Never", "Unknown" or empty. It stays empty
            // for a non-trial death_day of 0 or a negative value other than -1, and for a flagged
            // trial whose hard expiry has already passed.
            string ret = string.Empty;
            var expired = false;
            if (_vlsFeatureInfo.lic_type == VLS_LIC_TYPE_TRIAL)
            {
                var dtExpires = CLCHelper.ConvertFromUnixTimestampToLocalTime(_vlsFeatureInfo.death_day);
                DateTime expDateTime = dtExpires;
                var startDate = VlsActivationDate.ToLocalTime();
                switch (_vlsFeatureInfo.trial_current_status)
                {
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_CALENDAR_NOSTART: //calendar-based trial yet to be executed
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_CALENDAR_STARTED:
                        if (_vlsFeatureInfo.trial_calendar_period_left > 0)
                            expDateTime = new DateTime(startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Year,
                                startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Month,
                                startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Day, 23, 59, 59);
                        // An unexhausted trial is flagged in two cases: its activation date is in
                        // the future, or its computed end is later than the end a trial starting
                        // today could reach. For example, activation five days ahead sets expired
                        // through the first test alone.
                        if (startDate > DateTime.Now ||
                            expDateTime > new DateTime(DateTime.Today.AddDays(_vlsFeatureInfo.trial_days_count - 1).Year,
                                DateTime.Today.AddDays(_vlsFeatureInfo.trial_days_count - 1).Month,
                                DateTime.Today.AddDays(_vlsFeatureInfo.trial_days_count - 1).Day, 23, 59, 59))
                            expired = true;
                        break;
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_EXPIRED:
                        expDateTime = new DateTime(startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Year,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Month,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Day, 23, 59, 59);
                        // An exhausted trial whose computed end is still ahead is flagged, and its
                        // end moves to the day before activation.
                        if (expDateTime > DateTime.Now)
                        {
                            expired = true;
                            expDateTime = new DateTime(startDate.AddDays(-1).Date.Year, startDate.AddDays(-1).Date.Month,
                                startDate.AddDays(-1).Date.Day, 23, 59, 59);
                        }
                        break;
                    default:
                        expDateTime = new DateTime(startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Year,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Month,
                            startDate.AddDays(_vlsFeatureInfo.trial_days_count - 1).Date.Day, 23, 59, 59);
                        break;
                }

                // A flagged trial reports "Unknown" when death_day is -1 or still in the future.
                // An unflagged trial reports the Unix timestamp of the trial end, or of the
                // earlier of hard expiry and trial end when death_day is not -1.
                if (expired)
                {
                    if (_vlsFeatureInfo.death_day == -1) //never expires
                        ret = "Unknown";
                    else if (CLCHelper.ConvertFromUnixTimestampToLocalTime(_vlsFeatureInfo.death_day) >
                             DateTime.Now) //Trial tampering
                        ret = "Unknown";
                }
                else
                    ret = CLCHelper
                        .ConvertToUnixTimestamp((_vlsFeatureInfo.death_day == -1
                            ? expDateTime
                            : dtExpires < expDateTime
                                ? dtExpires
                                : expDateTime).ToUniversalTime()).ToString(CultureInfo.InvariantCulture);
            }
            else if (_vlsFeatureInfo.death_day == -1) //never expires
            {
                ret = "Never";
            }
            else if (_vlsFeatureInfo.death_day > 0)
            {
                //Addtional license is having earlier expiry than base product,so need to use additional license elapsed date for feature value calculation
                var addtionalLicenseInfos =
                    lstlicenseInfos.Where(
                            t => t.feature_name == _vlsFeatureInfo.feature_name && t.version == _vlsFeatureInfo.version)
                        .OrderByDescending(t => t.death_day);

                // Starts from this feature's death_day and raises it to the largest death_day
                // among records with the same name and version, but only while
                // _licenseInfo.birth_day is 0. For example, 1000 with matching records at 1500 and
                // 1200 gives "1500".
                long maxexpireTime = _vlsFeatureInfo.death_day;
                foreach (var info in addtionalLicenseInfos)
                    if (_licenseInfo.birth_day == 0 && maxexpireTime < info.death_day)
                        maxexpireTime = info.death_day;

                ret = maxexpireTime.ToString();
            }

            return ret;
        }
    }

    public override string FeatureName
    {
        get { return _vlsFeatureInfo.feature_name; }
    }

    public override string FeatureVersion
    {
        get { return _vlsFeatureInfo.version; }
    }

    public override bool IsFeatureTimeTamper
    {
        get { return _vlsFeatureInfo.check_time_tamper == 1; }
    }

    /// <summary>
    /// Stored flag set by callers, not read from the struct, unlike IsFeatureTimeTamper.
    /// </summary>
    public override bool IsFeatureTimeTampered { get; set; }

    public override bool IsGrace
    {
        get { return _vlsFeatureInfo.grace_period_flag == 1; }
    }

    public bool IsGraceLicense => _vlsFeatureInfo.isGraceLicense == 0;

    public override bool IsStandAlone
    {
        get { return _vlsFeatureInfo.is_standalone == 1; }
    }

    public override bool IsTrial
    {
        get { return _vlsFeatureInfo.lic_type == VLS_LIC_TYPE_TRIAL; }
    }

    public override string LicenseHash
    {
        get
        {
            // Going through LicenseInfo means each read may trigger an SDK query.
            return LicenseInfo.license_hash;
        }
    }

    public VLSlicenseInfo LicenseInfo
    {
        get
        {
            // Reloads on every access. The only index ever passed is 0, so with several records
            // the record at index 0 is requested.
            GetLicenseInfo(0);

            return _licenseInfo;
        }
    }

    [Browsable(false)]
    public override string LicenseModelSummary
    {
        get
        {
            // Builds a comma-separated summary from the license type, an optional "Redundant",
            // "Standalone" or "Network" with a user count, then trial details. A num_licenses of
            // 2097150 prints "unlimited". For example, an Exclusive network license with 5
            // licenses and no trial gives "Exclusive, Network, 5 users".
            var licModelSummary = LicenseType + ", ";
            if (_vlsFeatureInfo.isRedundant == 1)
                licModelSummary += "Redundant, ";

            if (_vlsFeatureInfo.is_standalone == 1)
            {
                licModelSummary += "Standalone";
                // A standalone license shows a user count only when more than one license is
                // granted.
                if (_vlsFeatureInfo.num_licenses > 1)
                    licModelSummary = licModelSummary + ", " +
                                      (_vlsFeatureInfo.num_licenses == 2097150
                                          ? "unlimited"
                                          : _vlsFeatureInfo.num_licenses.ToString()) + " users";
            }
            else
            {
                licModelSummary += "Network, " +
                                   (_vlsFeatureInfo.num_licenses == 2097150
                                       ? "unlimited"
                                       : _vlsFeatureInfo.num_licenses.ToString()) + " users";
            }

            if (_vlsFeatureInfo.lic_type == VLS_LIC_TYPE_TRIAL)
            {
                // A trial appends "Trial", then a word for a known trial state, then the days left
                // when positive. An unstarted trial with 14 days left adds ", Trial, Unused, 14
                // days left".
                licModelSummary = licModelSummary + (licModelSummary.Length > 0 ? ", " : String.Empty) + "Trial";
                switch (_vlsFeatureInfo.trial_current_status)
                {
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_CALENDAR_NOSTART:
                        var trialUnused = "Unused";
                        licModelSummary = licModelSummary + (licModelSummary.Length > 0 ? ", " : String.Empty) +
                                          trialUnused;
                        break;
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_CALENDAR_STARTED:
                        var trialStarted = "Trial";
                        licModelSummary = licModelSummary + (licModelSummary.Length > 0 ? ", " : String.Empty) +
                                          trialStarted;
                        break;
                    case (int)VLS_TRIAL_STATES.VLS_TRIAL_EXPIRED:
                        var trialExhausted = "Exhausted";
                        licModelSummary = licModelSummary + (licModelSummary.Length > 0 ? ", " : String.Empty) +
                                          trialExhausted;
                        break;
                }

                if (_vlsFeatureInfo.trial_calendar_period_left > 0)
                    licModelSummary = licModelSummary +
                                      (licModelSummary.Length > 0 ? ", " : String.Empty) +
                                      _vlsFeatureInfo.trial_calendar_period_left +
                                      " days left";
            }

            return licModelSummary;
        }
    }

    public override string LicenseModelType { get; set; }

    public override CompatibleLicensePacks CompatiblePacks { get; set; }

    public override RMSLicenseType LicenseType
    {
        // Direct cast, so is_additive values 0, 1 and 2 map to Additive, Exclusive and Aggregate;
        // any other value gives an unnamed enum value.
        get { return (RMSLicenseType)_vlsFeatureInfo.is_additive; }
    }

    public override LicenseVersion LicenseVersion
    {
        // Cast to the uint-backed LicenseVersion; unlisted raw values pass through unnamed.
        get { return (LicenseVersion)_vlsFeatureInfo.license_version; }
    }

    internal override Utils.LockSelectors LockingCriteria
    {
        // locking_crit is cast to the LockSelectors bit flags.
        get { return (Utils.LockSelectors)_vlsFeatureInfo.locking_crit; }
    }

    internal override LockingType LockingType
    {
        // is_node_locked is cast, so 0 means node locked and 1 floating.
        get { return (LockingType)_vlsFeatureInfo.is_node_locked; }
    }

    internal override int LogEncryptionLevel
    {
        get { return _vlsFeatureInfo.log_encrypt_level; }
    }

    internal override string PublicVendorInfo
    {
        get { return _vlsFeatureInfo.plain_vendor_info; }
    }

    internal override string[] ServerLockingCriteria
    {
        get
        {
            // Entries are separated by "$$$". Entries equal to "0" are dropped, and each other
            // entry becomes its first two '-' parts joined by " - ", so "1-ABC" gives "1 - ABC".
            // Each kept entry must contain a '-'.
            var lstServerLockingInfo = _vlsFeatureInfo.server_locking_info.Split(new[] { "$$$" },
                StringSplitOptions.RemoveEmptyEntries);
            var lstLockingInfo = new List<string>();
            foreach (var lckInfo in lstServerLockingInfo)
                if (lckInfo != "0")
                {
                    var lckInfoSplitArr = lckInfo.Split('-');
                    lstLockingInfo.Add(lckInfoSplitArr[0] + " - " + lckInfoSplitArr[1]);
                }

            return lstLockingInfo.ToArray();
        }
    }

    internal override DateTime StartDate
    {
        // Returned in UTC straight from birth_day, without the trial arithmetic used for expiry.
        get { return CLCHelper.ConvertFromUnixTimestampToUtc(_vlsFeatureInfo.birth_day); }
    }

    private void GetLicenseInfo(int index)
    {
        // A single record is used as is and index is ignored; zero or several records lead to an
        // SDK lookup by this feature's name and version.
        if (lstlicenseInfos.Length == 1)
        {
            _licenseInfo = lstlicenseInfos.First();
        }
        else
        {
            _licenseInfo = new VLSlicenseInfo();
            // structSz is filled with the marshalled size of the struct before the struct is
            // passed by reference.
            _licenseInfo.structSz = 0;
            _licenseInfo.structSz = Marshal.SizeOf(_licenseInfo);
            var rmsDKCore = new RMSDKCore();
            rmsDKCore.VLSerrorHandle(0);
            rmsDKCore.VLSinitialize();
            rmsDKCore.VLSinitialize();
            // Selects the "no-net" contact server, the same value Utils.LicenseManagerRunning
            // treats as always running.
            rmsDKCore.VLSsetContactServer("no-net");
            rmsDKCore.VLSgetLicenseInfo(FeatureName, FeatureVersion, 0, null, 0, index, ref _licenseInfo);
        }
    }
}
