/*
 * Defines the XML shape of a full user record in the Security web-service namespace, with
 * GarvevexUserRecord as the GarvevexUser root element. The root carries id and userDefined
 * attributes. It nests one UserProperties element, one UserProfile element, a wrapped list of
 * roles, repeated timesheet and account-policy elements, and a wrapped list of object views. Every
 * class is a plain property bag: no value is validated or converted, and dates, times and several
 * numbers are kept as text. Nothing has a default, so a new instance starts with null references
 * and lists, false flags and zero numbers.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Account settings for one user, each read and written as a child element named in its
    /// XmlElement attribute.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserProperties{

        [XmlElement("userName")]
        public string UserName {
            get;
            set;
        }
        
        [XmlElement("password")]
        public string Password {
            get;
            set;
        }
        
        [XmlElement("description")]
        public string Description {
            get;
            set;
        }
        
        [XmlElement("singleAccessUser")]
        public bool IsSingleAccessUser {
            get;
            set;
        }
        
        [XmlElement("temporaryUser")]
        public bool IsTemporaryUser {
            get;
            set;
        }
        
        /// <summary>
        /// Both expiry dates stay unparsed strings, so their format is whatever the producing side
        /// sends and callers must parse them.
        /// </summary>
        [XmlElement("userExpiresDate")]
        public string UserExpiresDate {
            get;
            set;
        }
        
        [XmlElement("passwordExpiresDate")]
        public string PasswordExpiresDate {
            get;
            set;
        }
        
        /// <summary>
        /// The must-change and cannot-change flags are independent; nothing here stops both from
        /// being true at once.
        /// </summary>
        [XmlElement("mustChangePassword")]
        public bool IsMustChangePassword {
            get;
            set;
        }
        
        [XmlElement("cannotChangePassword")]
        public bool IsCannotChangePassword {
            get;
            set;
        }
        
        [XmlElement("accountDisabled")]
        public bool IsAccountDisabled {
            get;
            set;
        }
        
        [XmlElement("accountLockedOut")]
        public bool IsAccountLockedOut {
            get;
            set;
        }
        
        [XmlElement("modifyOwnProfile")]
        public bool IsModifyOwnProfile {
            get;
            set;
        }
        
        [XmlElement("canViewNavTree")]
        public bool IsCanViewNavTree {
            get;
            set;
        }
        
        [XmlElement("acceptedTerms")]
        public bool IsAcceptedTerms {
            get;
            set;
        }
        
        [XmlElement("expertViewEnabled")]
        public bool IsExpertViewEnabled {
            get;
            set;
        }
        
        [XmlElement("expertNavigationEnabled")]
        public bool IsExpertNavigationEnabled {
            get;
            set;
        }
        
        /// <summary>
        /// ADUser and User store the access type as ushort, but here it is a plain int element with
        /// no range check.
        /// </summary>
        [XmlElement("accessType")]
        public int AccessType {
            get;
            set;
        }
        
        [XmlElement("canDisableAlarmPopUps")]
        public bool IsCanDisableAlarmPopUps {
            get;
            set;
        }
        
        /// <summary>
        /// Element name LastLogin. The property stays null when the record has no such element.
        /// </summary>
        [XmlElement("LastLogin")]
        public LastLoginTime LastLoginTime {
            get;
            set;
        }
        
        /// <summary>
        /// These three AD flags are independent booleans; nothing in this class ties them to each
        /// other or to IsAccountDisabled.
        /// </summary>
        [XmlElement("ADAccountDisabled")]
        public bool IsAdAccountDisabled {
            get;
            set;
        }
        
        [XmlElement("ADAccountDeleted")]
        public bool IsAdAccountDeleted {
            get;
            set;
        }
        
        [XmlElement("ADAccountSynchronized")]
        public bool IsAdAccountSynchronized {
            get;
            set;
        }
    }
    
    /// <summary>
    /// Time of the last login as two strings, the zone identifier and the UTC timestamp, with no
    /// conversion between them.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class LastLoginTime {
        
        private string lastLoginTimeZoneIdfield;
        
        private string lastLogininUtcTimeStampfield;
        
        [XmlElement("lastLoginTimeZoneId")]
        public string LastLoginTimeZoneId {
            get {
                return this.lastLoginTimeZoneIdfield;
            }
            set {
                this.lastLoginTimeZoneIdfield = value;
            }
        }
        
        /// <summary>
        /// XML names are case sensitive, so the element must be spelled exactly
        /// lastLogininUTCTimeStamp. Any other casing leaves the property null on read.
        /// </summary>
        [XmlElement("lastLogininUTCTimeStamp")]
        public string LastLogininUtcTimeStamp {
            get {
                return this.lastLogininUtcTimeStampfield;
            }
            set {
                this.lastLogininUtcTimeStampfield = value;
            }
        }
    }
    
    /// <summary>
    /// Root record for one user. Each nested class in this file describes one of its child
    /// elements.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [XmlRoot("GarvevexUser", Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", IsNullable = false)]
    [Serializable()]
    public sealed class GarvevexUserRecord {

        [XmlElement("UserProperties")]
        public UserProperties UserProperties {
            get;
            set;
        }
        
        [XmlElement("UserProfile")]
        public UserProfile UserProfile {
            get;
            set;
        }
        
        /// <summary>
        /// With no XmlArray attribute, the list is wrapped in an element named after the property,
        /// Roles, and each entry is a Role child.
        /// </summary>
        [XmlArrayItem("Role", typeof(UserRole), IsNullable=false)]
        public List<UserRole> Roles {
            get;
            set;
        }
        
        /// <summary>
        /// XmlElement on a list writes each entry as its own UserTimesheet element directly under
        /// the root, with no wrapper, unlike Roles and ObjectViews.
        /// </summary>
        [XmlElement("UserTimesheet")]
        public List<UserTimesheet> UserTimesheet {
            get;
            set;
        }
        
        [XmlElement("UserAccountPolicy")]
        public List<UserAccountPolicy> UserAccountPolicy {
            get;
            set;
        }
        
        /// <summary>
        /// Wrapped like Roles: an ObjectViews element holding one ObjectView element per entry.
        /// </summary>
        [XmlArrayItem("ObjectView", typeof(UserObjectView), IsNullable=false)]
        public List<UserObjectView> ObjectViews {
            get;
            set;
        }
        
        /// <summary>
        /// Both root attributes are strings. Unlike User.StrUserDefined, userDefined is not
        /// converted to bool here.
        /// </summary>
        [XmlAttribute("id")]
        public string Id {
            get;
            set;
        }
        
        [XmlAttribute("userDefined")]
        public string UserDefined {
            get;
            set;
        }
    }

    /// <summary>
    /// A role reference that carries only its id attribute.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserRole {
        
        private string idField;
        
        [XmlAttribute("id")]
        public string Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
    }
    
    /// <summary>
    /// One timesheet: a grace period in minutes and a list of hour entries written as repeated
    /// hourSet elements.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserTimesheet {
        
        private int gracePeriodMinutesField;
        
        private List<UserTimesheetHourSet> hourSetField;
        
        [XmlElement("gracePeriodMinutes")]
        public int GracePeriodMinutes {
            get {
                return this.gracePeriodMinutesField;
            }
            set {
                this.gracePeriodMinutesField = value;
            }
        }
        
        [XmlElement("hourSet")]
        public List<UserTimesheetHourSet> HourSet {
            get {
                return this.hourSetField;
            }
            set {
                this.hourSetField = value;
            }
        }
    }
    
    /// <summary>
    /// One hour entry, with hour and access integers as attributes; neither value is range-checked.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserTimesheetHourSet {
        
        private int hourField;
        
        private int accessField;
        
        [XmlAttribute("hour")]
        public int Hour {
            get {
                return this.hourField;
            }
            set {
                this.hourField = value;
            }
        }
        
        [XmlAttribute("access")]
        public int Access {
            get {
                return this.accessField;
            }
            set {
                this.accessField = value;
            }
        }
    }
    
    /// <summary>
    /// Account policy settings. Each boolean switch is declared next to the string setting of the
    /// same topic: expiry with expiry days, history with remembered passwords, lockout with bad
    /// login attempts, and session termination with minutes. XmlSerializer writes the elements in
    /// this declared order. The numeric settings are strings, so an empty or non-numeric value
    /// passes through unchanged.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserAccountPolicy {
        
        private bool passwordNeverExpiresField;
        
        private bool noPasswordHistoryField;
        
        private bool noAccountLockoutField;
        
        private bool neverTerminateSessionField;

        private string terminateMinutesField;
        
        private string passwordExpiresDaysField;

        private string badLoginAttemptsField;
        
        private string rememberPasswordsNumberField;
        
        [XmlElement("passwordNeverExpires")]
        public bool PasswordNeverExpires {
            get {
                return this.passwordNeverExpiresField;
            }
            set {
                this.passwordNeverExpiresField = value;
            }
        }        
        [XmlElement("passwordExpiresDays")]
        public string PasswordExpiresDays {
            get {
                return this.passwordExpiresDaysField;
            }
            set {
                this.passwordExpiresDaysField = value;
            }
        }
        
        [XmlElement("noPasswordHistory")]
        public bool NoPasswordHistory {
            get {
                return this.noPasswordHistoryField;
            }
            set {
                this.noPasswordHistoryField = value;
            }
        }
        
        [XmlElement("rememberPasswordsNumber")]
        public string RememberPasswordsNumber {
            get {
                return this.rememberPasswordsNumberField;
            }
            set {
                this.rememberPasswordsNumberField = value;
            }
        }
        
        [XmlElement("noAccountLockout")]
        public bool NoAccountLockout {
            get {
                return this.noAccountLockoutField;
            }
            set {
                this.noAccountLockoutField = value;
            }
        }        
        [XmlElement("badLoginAttempts")]
        public string BadLoginAttempts {
            get {
                return this.badLoginAttemptsField;
            }
            set {
                this.badLoginAttemptsField = value;
            }
        }
        
        [XmlElement("neverTerminateSession")]
        public bool NeverTerminateSession {
            get {
                return this.neverTerminateSessionField;
            }
            set {
                this.neverTerminateSessionField = value;
            }
        }
        
        [XmlElement("terminateMinutes")]
        public string TerminateMinutes {
            get {
                return this.terminateMinutesField;
            }
            set {
                this.terminateMinutesField = value;
            }
        }
    }
    
    /// <summary>
    /// A reference to a viewed object; all five attributes are kept as strings.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserObjectView {
        
        private string idField;
        
        private string uniqueIdField;
        
        private string locationField;

        private string classIdField;
        
        private string classVersionField;
        
        [XmlAttribute("id")]
        public string Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        [XmlAttribute("uniqueId")]
        public string UniqueId {
            get {
                return this.uniqueIdField;
            }
            set {
                this.uniqueIdField = value;
            }
        }
        
        [XmlAttribute("location")]
        public string Location {
            get {
                return this.locationField;
            }
            set {
                this.locationField = value;
            }
        }
        
        [XmlAttribute("classId")]
        public string ClassId {
            get {
                return this.classIdField;
            }
            set {
                this.classIdField = value;
            }
        }
        
        [XmlAttribute("classVersion")]
        public string ClassVersion {
            get {
                return this.classVersionField;
            }
            set {
                this.classVersionField = value;
            }
        }
    }
    
    /// <summary>
    /// Profile details of the user; every value is a string except the audible alarm flag.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", AnonymousType = true)]
    [Serializable()]
    public sealed class UserProfile {
        
        [XmlElement("fullName")]
        public string FullName {
            get;
            set;
        }
        
        [XmlElement("emailAddress")]
        public string EmailAddress {
            get;
            set;
        }
        
        [XmlElement("phoneNumber")]
        public string PhoneNumber {
            get;
            set;
        }
        
        [XmlElement("language")]
        public string Language {
            get;
            set;
        }
        [XmlElement("defaultView")]
        public string DefaultView {
            get;
            set;
        }
        
        [XmlElement("audibleAlarm")]
        public bool IsAudibleAlarm {
            get;
            set;
        }
    }
}
