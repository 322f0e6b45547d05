namespace SolreTra.Garvevex.DataAccess.FunctionSpecification
{
    /// <summary>
    /// This enum is an well defined list of functions id defined by CCTServer.
    /// If you need to add a new function then you can add it to the well defined list
    /// if there are no holes  there currently between the enumerations or you can append it 
    /// to the list at the end of the functions.
    /// If it is not desired to add the function to the CCT function ids enum then update the function.xml file  to
    /// - Add to the FunctionList section with the FunctionItem and map it to the functionId specified.
    /// - Add DataSourceList section in the function xml file below and Add the data Sources with the mode enums as specified.
    ///   The EnumDataSource constitutes of the data services which are to be called in this order and if a function
    ///   is to be defined for offline mode like ReadAttributes then its mode enum specified should be specified as Offline.
    /// - You _have_ to add DataSourceAssemblyItem Section in the FunctionXml file with the DataSourceName 
    ///   value should _match_ with the EnumDataSource in function xml and it should have the ClassName with full namespace
    ///   where the Function Implementation resides.
    ///    example : <DataSourceName>MceRequest</DataSourceName><AssemblyName>MCEAccess</AssemblyName><ClassName>GarvevexIII.MCEAccess.MCERequest</ClassName>
    /// </summary>
    public enum CCTFunctionId : ushort
    {
        /// <summary>
        /// Members are matched by name against FunctionName in Function.xml, so renaming one breaks
        /// its catalog entry. Numbering starts at 1, so zero, the default value, names no function.
        /// </summary>
        SendCommand = 1,                       // 1
        ReadAttributes,                        // 2
        WriteAttributes,                       // 3
        ReadDiagram,                           // 4
        ReadDiagramBlock,                      // 5
        WriteDiagram,                          // 6
        CreateObject,                          // 7    
        DeleteObject,                          // 8
        TransferData,                          // 9
        GetSamples,                            // 10
        ReadViewAttributes,                    // 11
        SubmitNewCommand,                      // 12
        GetCommandStatus,                      // 13    
        SetEventState,                         // 14
        AcknowledgeEvents,                     // 15
        DiscardEvents,                         // 16
        SnoozeEvents,                          // 17
        SnoozeAll,                             // 18
        GetTopEvent,                           // 19
        EditMultiple,                          // 20
        Login,                                 // 21
        Logout,                                // 22
        GetPropertyList,                       // 23
        GetExtensions,                         // 24
        GetPortList,                           // 25
        GetViewMaps,                           // 26
        GetStaticView,                         // 27
        GetView,                               // 28
        GetObjectPropertyList,                 // 29
        ExecuteQuery,                          // 30
        GetQueryNames,                         // 31
        GetQueryParams,                        // 32
        GetResultsSchema,                      // 33
        GetResultsSchemaForCommand,            // 34
        ExecuteCommandQuery,                   // 35
        ReadPaletteSet,                        // 36
        GetDatasetAsXml,                       // 37
        Transaction,                           // 38
        AddAnnotation,                         // 39
        IsAnnotationSupported,                 // 40
        GetAnnotations,                        // 41
        GetAudits,                             // 42
        ClearAudits,                           // 43
        ForwardAudits,                         // 44
        DiscardAudits,							// 45
        UpdateAudits,							// 46

		GetEvents,                             // 47
        UpdateEventList,                       // 48

		AcceptedTermsAndConditions,            // 49
		/// <summary>
		/// From here the values are implicit: GetUsers is 50 and GetPropertyCommandView is 66.
		/// Inserting a member anywhere in this run shifts every later value up to
		/// UpdateStaticDatabaseData, and the trailing number comments do not follow.
		/// </summary>
		GetUsers,
		GetGroups,
		DeleteUser,
		DeleteGroup,
		GetUser,
		GetGroup,
		GetRecord,
		JavaLogoutService,
		SavePassword,
		SaveRecord,
		SaveUser,
		SaveGroup,
		SetAccountDisabled,
		ChangeAdminPassword,
		ResetPassword,
		GetCommandView,
		GetPropertyCommandView,

        //Clone Garvevex Item function used to clone
        CloneGarvevexItem,                      // 67

        ChangeCommandState,                    // 68

        CommissioningCommunicationData,        // 69
        Connect,                               // 70
        Disconnect,                            // 71
        GetConnectionStatus,                   // 72
        UploadData,                            // 73
        GetDevicePackageFileInformation,       // 74
        FinishSelection,                       // 75
        CreateSystemFromCIF,                   // 76
        CreateCIFFromSystem,                   // 77
        UploadCIF,                             // 78
        RemoveSystem,                          // 79
        StartSimulation,                       // 80
        StopSimulation,                        // 81
        GetSimulationValues,                   // 82
        SaveSimulationValues,                  // 83
        GetSupervisorList,                     // 84
        GetDiscoveredList,                     // 85
        WriteDiagramBlock,                     // 86
        GetEnumValues,                         // 87
        StartDeviceDiscovery,                  // 88
        CancelDeviceDiscovery,                 // 89
        GetControllerInfo,                     // 90
        GetControllerUsage,                    // 91
        ExportModule,                          // 92
        GetJobInformation,                     // 93
        WriteJobInformation,                   // 94
        GetSupervisorListNew,                  // 95
        IsLocalDisplay,                        // 96
        Upgrade,                               // 97
        GetZigBeeSupervisorList,               // 98
        BertInterface,                         // 99
        GetCCTVersion,                         // 100
        BertSignalPreferences,                 // 101
        GetSetPropIds,                         // 102
        GetAdvancedReferences,                 // 103
        ConnectToEthernetWithLogin,            // 104
        GetInstalledPackages,                  // 105
        GetApplicationIncompatibilities,       // 106
        UpdateStaticDatabaseData,              // 107
        /// <summary>
        /// Values 108 and 109 are unused. A third member added after UpdateStaticDatabaseData would
        /// also take 110, and C# lets two members share a value without error.
        /// </summary>
        AddNetDevice = 110,                    // 110
        ModifyNetDevice,                       // 111
        GetRadioPackageFileInformation,        // 112
        UpdateDeviceCache,                     // 113
        /// <summary>
        /// Values 114 and 115 are unused; UpdateDeviceCache is 113.
        /// </summary>
        GetProvisioningPackageNecessity = 116, // 116
        WriteCafToSCT,                         // 117
        /// <summary>
        /// Values 118 and 119 are unused. New ids can go into a gap or after 120.
        /// </summary>
        ReplaceNetSensorDevice = 120,          // 120
    }
}
