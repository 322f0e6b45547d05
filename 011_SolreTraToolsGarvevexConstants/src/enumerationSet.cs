/*
 * Declares two ushort-backed enums whose numeric values, not names, are what AsString writes and
 * AsEnum reads, both with invariant culture. AsEnum parses the text as a ushort and casts it, so a
 * number with no member, such as 3 for AttributeCategorySet, comes back as an unnamed value
 * without error. None of these members carries DisplayStringAttribute, so GetDisplayString returns
 * null for all of them.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// With ushort as the underlying type, AsString's cast keeps the full value; for example
    /// Enabled becomes the string "4".
    /// </summary>
    public enum AddLocalDisplayBehaviorSet : ushort
    {
        /// <summary>
        /// None is zero, which is also default(AddLocalDisplayBehaviorSet), so an unset field reads
        /// as None.
        /// </summary>
        None = 0,
        Auto = 1,

        // Members 005 uses whose numbers no file gives: they are assigned.
        AAC = 2,
        DoNotAdd = 3,
        Enabled = 4
    }

    /// <summary>
    /// Numbering has gaps at 3, 60, 63 and 99 through 102; AsEnum turns those numbers into unnamed
    /// values, and Enum.GetName returns null for them, so GetDisplayString does too.
    /// </summary>
    public enum AttributeCategorySet : ushort
    {
        Default = 0,
        CommandReference = 1,
        FunctionalName = 2,
        Version = 4,
        TcuPercentIo = 5,
        TcuSnvtSwitch = 6,
        TcuSnvtTempSetpt = 7,
        TcuSnvtTodEvent = 8,
        TcuSnvtHvacOverid = 9,
        UnitStatus = 10,
        ObjectName = 11,
        IpAddress = 12,
        IpSubnetMask = 13,
        DnsHostname = 14,
        Table = 15,
        LogicEquation = 16,
        N2ControllerAddress = 17,
        N2PointAddress = 18,
        MinAndMaxValue = 19,
        MinAndMaxPrestart = 20,
        BacnetDeviceObjectPropertyReference = 21,
        BacnetPropertyObjectReference = 22,
        FileData = 23,
        UnqualifiedDnsHostname = 24,
        HostNameOrIpAddress = 25,
        ModemConfigurationInfo = 26,
        PhoneNumber = 27,
        Password = 28,
        EmailAddress = 29,
        ListOfReadAccessResult = 30,
        ListOfReadAccessSpecification = 31,
        UserName = 32,
        ParentalInput = 33,
        TextBlock = 34,
        StatesText = 35,
        NumberOfStates = 36,
        DestinationDeliveryAgentFilters = 37,
        MacAddress = 38,
        DynamicEnumSet = 39,
        RgbColor = 40,
        ExecutableFile = 41,
        FileType = 42,
        UiViewContent = 43,
        EditableClassIds = 44,
        AuthorizationCategory = 45,
        WildcardDates = 46,
        RefreshRate = 47,
        SiteDirector = 48,
        EmailAddressList = 49,
        WrapAroundTextBox = 50,
        DataRecordId = 51,
        EntityId = 52,
        AccessProfileId = 53,
        IdentifierId = 54,
        BadgeId = 55,
        BiometricId = 56,
        EntityGroupId = 57,
        IntrusionGroupId = 58,
        AccessGroupId = 59,
        IdentifierFormatId = 61,
        EncryptedPassword = 62,
        TagSensitiveString = 64,
        PrivilegeMask = 65,
        SpecialCaseUiNees = 66,
        UiForCommandPersistence = 67,
        UiFormatForDllrProfileAttrs = 68,
        UiFormatForDataAndTime = 69,
        UiForScheduleObject = 70,
        UiForLoadRatingLists = 71,
        UiForAlarmValues = 72,
        UiForGraphicAlias = 73,
        LimitAlarmStringLength = 74,
        UiFormatForBacnetRecipients = 75,
        UiFormatForNetworkDestination = 76,
        UiFormatForWindowInterval = 77,
        UiFormatForAvgMinAndMaxValues = 78,
        UiFormatForReferences = 79,
        UiFormatForColumnDefinition = 80,
        UiValidationForLonNullState = 81,
        UiValidationForLonHoldState = 82,
        PreventEditOfValueFromUi = 83,
        PositiveValueCategory = 84,
        UseDefaultEditInUi = 85,
        ListOfUniqueValue = 86,
        DestinationDeliveryAgentAuditFilters = 87,
        UiFormatForDatetimePattern = 88,
        UiFormatForDatePattern = 89,
        UiFormatForTimePattern = 90,
        UiFormatForUnspecifiedDatetime = 91,
        UiFormatForUnspecifiedDate = 92,
        UiFormatForUnspecifiedTime = 93,
        UsernameMask = 94,
        BacnetCommPassword = 95,
        BacnetStringSupportingLeadingAndTrailingSpaces = 96,
        Sha256HashedPassword = 97,
        BacnetTimestamp = 98,
        /// <summary>
        /// Members from here on are numbered from 103; a new member needs a number not already
        /// used, since AsString output identifies members only by number.
        /// </summary>
        CustomEnum = 103,
        Ipv6Address = 104,
        HostnameIpv4AndIpv6 = 105,
        SiteDirectorIpv6 = 106,
        ChoiceStructure = 107,
        BacnetDeviceObjectReference = 108,
        /// <summary>
        /// BacnetObjectReference at 109 is the highest member, yet ushort.Parse in AsEnum still
        /// accepts any number up to 65535.
        /// </summary>
        BacnetObjectReference = 109
    }
}
