' Keeps a fixed catalogue of device models in a typed DataTable and answers questions about it for
' the rest of the program. The constructor fills the catalogue once. After that, each lookup
' either finds a row by its numeric ModelNameID, which is the DevModelNames value, or scans every
' row for a case-insensitive match on one text column. The version-dependent methods map a
' CCTVersions value to several results: a version string, class-set numbers, the communication
' types offered, and the device lists for each bus, which come from hard-coded model lists joined
' with the catalogue. Methods catch their own exceptions, report them through the ErrHnd message
' box and then return a default value instead of throwing.
Imports Garvevex.Device
Imports Packaging.Bundles


''' <summary>
''' Each instance owns its own catalogue table, so every method except the shared ones works on the
''' table filled by this instance's constructor.
''' </summary>
Public Class Definitions

  Private Const DICT_Context_Validation As String = "Definitions_Validate"

  '*** BACnet device model names ***
  '
  Public Enum DevModelNames As Integer
    ''' <summary>
    ''' Each value also serves as the ModelNameID key of the catalogue rows, so the numbers must
    ''' match the first argument of the matching AddDeviceInformationRow call. No row is added for
    ''' Unknown (0), so a lookup with it finds nothing. The member names are also matched as plain
    ''' text, ignoring case, by the two string lookups that scan this enum.
    ''' </summary>
    Unknown = 0
    MS_FAC2611_0 = 1
    MS_FAC2612_0 = 2
    MS_FAC3611_0 = 3
    MS_FCU1611_0 = 4
    MS_FEC1610_0 = 5
    MS_FEC2610_0 = 6
    MS_NCE25 = 7
    MS_VAV1611_0 = 8
    MS_VMA1610_0 = 9
    MS_VMA1615_0 = 10
    MS_VMA1617_0 = 11
    MS_VMA1620_0 = 12
    MS_VMA1626 = 13
    MS_VMA1628 = 14
    MS_VMA1630_0 = 15
    MS_VMA1632_0 = 16
    MS_VMA1656 = 17
    MS_VMA1826 = 18
    MS_VMA1832_0 = 19
    MS_DIS1710_0 = 20
    MS_IOM1710_0 = 21
    MS_IOM2710_0 = 22
    MS_IOM2721_0 = 23
    MS_IOM3710_0 = 24
    MS_IOM3721_0 = 25
    MS_IOM3731_0 = 26
    MS_IOM3732_0 = 27
    MS_IOM4710_0 = 28
    NetRCM = 29
    NetSensor = 30
    NetSensorCO2 = 31
    NetSensorDuct = 32
    NetVSD = 33
    JAB0410 = 34
    JAB6610 = 35
    JDB1610 = 36
    JDB6410 = 37
    JDB8010 = 38
    JDB8410 = 39
  End Enum

  ''' <summary>
  ''' BACnet is 0. It is the default and the fallback result of GetCommunicationTypeId, and it is
  ''' always the first entry in the dictionary from GetSupportedCommunicationTypes.
  ''' </summary>
  Public Enum CommunicationTypes As Integer
    BACnet = 0
    N2 = 1
  End Enum

  ''' <summary>
  ''' Returned by value from GetDeviceSABus_AddressRange. Every path there sets both fields before
  ''' the return, unless an exception happens first.
  ''' </summary>
  Public Structure SABusAddrRange
    Public MinAddr As Integer
    Public MaxAddr As Integer
  End Structure

  ''' <summary>
  ''' The shared catalogue behind every lookup. It is cleared and filled in
  ''' FillDeviceInformationTable and read through FindByModelNameID or by scanning its rows. The
  ''' DeviceInformation property hands out this same instance, so changes made through it affect
  ''' later lookups.
  ''' </summary>
  Private mdt_DeviceInformation As New DataSet_Definitions.DeviceInformationDataTable


  '***********************************
  '*** Constructor
  '
  Public Sub New()
    ' Any failure while filling the table is shown in a message box instead of being thrown, so
    ' the object is still created even if the catalogue is only partly filled.
    Try
      ' This must run before any other instance method, because those methods assume the catalogue
      ' already holds its rows.
      FillDeviceInformationTable()

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try
  End Sub


  '***********************************
  '*** Standard
  '***********************************
  '*** Error handler
  ''
  Private Shared Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
    ' Shows a modal message built from the message text and a "Type\Method" location. Callers pass
    ' that location from reflection on their own method. No method here throws past this point, so
    ' each caller goes on and returns its prepared default value.
    MsgBox("Error: '" & Message & "'" & vbCrLf & "in " & txt1 & "\" & Method)
  End Sub



  '*********************************************
  '*** Get ApplicationSoftware version string
  '
  Public Function GetApplSWVersionString(ByVal CCT_Version As mCCTVersions.CCTVersions) As String
    ' An empty string is the result for unknown versions and for exceptions.
    Dim VersionStringReturn As String = String.Empty

    Try
      ' Maps each known version to a fixed display string. For example, v05_03 gives "5.3".
      Select Case CCT_Version
        Case mCCTVersions.CCTVersions.v10_04
          VersionStringReturn = "10.4"
        Case mCCTVersions.CCTVersions.v10_02
          VersionStringReturn = "10.2"
        Case mCCTVersions.CCTVersions.v10_01
          VersionStringReturn = "10.1"
        Case mCCTVersions.CCTVersions.v10_00
          VersionStringReturn = "10.0"
        Case mCCTVersions.CCTVersions.v06_00
          VersionStringReturn = "6.0"
        Case mCCTVersions.CCTVersions.v05_03
          VersionStringReturn = "5.3"
        ' All six of these versions share one string, so v03_00 and v05_01 both return "2.1" and
        ' not their own numbers.
        Case mCCTVersions.CCTVersions.v03_00,
             mCCTVersions.CCTVersions.v03_01,
             mCCTVersions.CCTVersions.v04_00,
             mCCTVersions.CCTVersions.v04_01,
             mCCTVersions.CCTVersions.v05_00,
             mCCTVersions.CCTVersions.v05_01
          VersionStringReturn = "2.1"
        ' Any version not listed, including Unknown, shows a message and leaves the empty string
        ' as the result.
        Case Else
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't know what to do for CCT-Version '" & CCT_Version & "'")
      End Select

    Catch ex As Exception
      ' The value is reset here as well, so an exception never returns a partly chosen string.
      VersionStringReturn = String.Empty
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return VersionStringReturn
  End Function



  '*********************************************************
  '*** Get expected ApplicationSoftware ClassSetVersion
  '
  Public Function GetExpectedApplicationClassSetVersion(ByVal CCTVer As mCCTVersions.CCTVersions) As UInt16
    ' 0 is returned for any version not listed below, and also when an exception occurs.
    Dim VersionReturn As UInt16 = 0

    Try
      ' v10_01 and v10_02 share 62. Each older version maps to its major and minor digits joined
      ' together, for example v05_03 to 53 and v04_01 to 41.
      Select Case CCTVer
        Case mCCTVersions.CCTVersions.v10_01, mCCTVersions.CCTVersions.v10_02
          VersionReturn = 62
        Case mCCTVersions.CCTVersions.v10_00
          VersionReturn = 61
        Case mCCTVersions.CCTVersions.v06_00
          VersionReturn = 60
        Case mCCTVersions.CCTVersions.v05_03
          VersionReturn = 53
        Case mCCTVersions.CCTVersions.v05_01
          VersionReturn = 51
        Case mCCTVersions.CCTVersions.v05_00
          VersionReturn = 50
        Case mCCTVersions.CCTVersions.v04_01
          VersionReturn = 41
        Case mCCTVersions.CCTVersions.v04_00
          VersionReturn = 40
        Case mCCTVersions.CCTVersions.v03_01
          VersionReturn = 31
        Case mCCTVersions.CCTVersions.v03_00
          VersionReturn = 30
        ' Falls through to a message and leaves 0 in place. There is no default number for new
        ' versions, so each one has to be added here.
        Case Else
          '*** no 'default' case !!! ***
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't know what to do for CCT Version '" & CCTVer & "'")
      End Select

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return VersionReturn
  End Function



  '*********************************************
  '*** Get DeviceModel ClassSetVersion
  '
  Public Function GetDeviceModelClassSetVersionString(ByVal CCTVer As mCCTVersions.CCTVersions) As Integer
    ' -1 marks a version that is not listed, unlike the 0 used by
    ' GetExpectedApplicationClassSetVersion. Despite the name, the result is an Integer.
    Dim VersionReturn As Integer = -1

    Try
      ' Uses the same numbers as GetExpectedApplicationClassSetVersion for the versions listed.
      ' The only listed version that gives 62 is v10_01, so v10_02 goes to the Case Else path and
      ' gives -1.
      Select Case CCTVer
        Case mCCTVersions.CCTVersions.v10_01
          VersionReturn = 62
        Case mCCTVersions.CCTVersions.v10_00
          VersionReturn = 61
        Case mCCTVersions.CCTVersions.v06_00
          VersionReturn = 60
        Case mCCTVersions.CCTVersions.v05_03
          VersionReturn = 53
        Case mCCTVersions.CCTVersions.v05_01
          VersionReturn = 51
        Case mCCTVersions.CCTVersions.v05_00
          VersionReturn = 50
        Case mCCTVersions.CCTVersions.v04_01
          VersionReturn = 41
        Case mCCTVersions.CCTVersions.v04_00
          VersionReturn = 40
        Case mCCTVersions.CCTVersions.v03_01
          VersionReturn = 31
        Case mCCTVersions.CCTVersions.v03_00
          VersionReturn = 30
        ' Shows a message and returns -1 for every version not listed above.
        Case Else
          '*** no 'default' case !!! ***
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't know what to do for CCT Version '" & CCTVer & "'")
      End Select

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return VersionReturn
  End Function



  '*******************************************************
  '*******************************************************
  '*** Communication-Types
  '*******************************************************
  '*******************************************************
  '*******************************************************
  ' Get CommunicationTypeId by CommunicationType text
  '
  Public Shared Function GetCommunicationTypeId(ByVal CommunicationType_Text As String) As CommunicationTypes
    ' BACnet is the starting value, so an exception inside the Select still returns BACnet.
    Dim CommunicationTypeId As CommunicationTypes = CommunicationTypes.BACnet

    Try
      ' Both sides are upper-cased, so the match ignores case. For example, "n2" or "N2" gives N2,
      ' and "bacnet" gives BACnet.
      Select Case UCase(CommunicationType_Text)
        Case UCase(CommunicationTypes.BACnet.ToString)
          CommunicationTypeId = CommunicationTypes.BACnet
        Case UCase(CommunicationTypes.N2.ToString)
          CommunicationTypeId = CommunicationTypes.N2
        ' Any other text, including an empty string, quietly gives BACnet without a message.
        Case Else
          CommunicationTypeId = CommunicationTypes.BACnet
      End Select
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return CommunicationTypeId
  End Function


  '*****************************************************************************
  '*** We only support N2 (so far !!!) for devices that have the SA-bus
  '*****************************************************************************
  ' Get supported communication-types (collection / dictionary)
  '
  Public Function GetSupportedCommunicationTypes(ByVal CctVer As mCCTVersions.CCTVersions, ByVal DevModelId As DevModelNames) As Dictionary(Of CommunicationTypes, String)
    ' The keys are CommunicationTypes values and the values are display labels from
    ' mMain.Transl4Displ. The dictionary is returned empty if the version is Unknown or if an
    ' exception happens before the first Add.
    Dim list_Return As New Dictionary(Of CommunicationTypes, String)
    Dim CommunicationTypes_Id As CommunicationTypes

    Try
      Select Case CctVer
        ' Throwing here jumps to the Catch below, which shows the message, so the caller gets an
        ' empty dictionary.
        Case mCCTVersions.CCTVersions.Unknown
          Throw New Exception("Don't know what to do for CCT-Version '" & CctVer.ToString & "'")

        ' Every version up to v10_00 gives only BACnet, whatever the device model.
        Case mCCTVersions.CCTVersions.v03_00,
             mCCTVersions.CCTVersions.v03_01,
             mCCTVersions.CCTVersions.v04_00,
             mCCTVersions.CCTVersions.v04_01,
             mCCTVersions.CCTVersions.v05_00,
             mCCTVersions.CCTVersions.v05_01,
             mCCTVersions.CCTVersions.v05_03,
             mCCTVersions.CCTVersions.v06_00,
             mCCTVersions.CCTVersions.v10_00
          '*** for 'old' versions only BACnet is supported !!! ***
          CommunicationTypes_Id = CommunicationTypes.BACnet
          ' The label text comes from the "CctBusTypes" section, looked up with the enum name,
          ' here "BACnet".
          list_Return.Add(CommunicationTypes_Id, mMain.Transl4Displ("CctBusTypes", "Label", CommunicationTypes_Id.ToString))

        ' This branch handles every version not listed above other than Unknown, for example
        ' v10_01, v10_02 or v10_04. These versions can also offer N2.
        Case Else
          '*******************************************************
          '*** All devices support BACnet;
          '*** devices with SA-bus support N2 as well
          '*******************************************************
          CommunicationTypes_Id = CommunicationTypes.BACnet
          ' BACnet is always added first, so it comes first whenever the dictionary's insertion
          ' order is followed.
          list_Return.Add(CommunicationTypes_Id, mMain.Transl4Displ("CctBusTypes", "Label", CommunicationTypes_Id.ToString))

          ' Uses the string overload with the enum's own member name. That name always matches
          ' itself in the enum scan, so any model with a catalogue row is found, and Unknown gives
          ' Nothing.
          Dim DI As DataSet_Definitions.DeviceInformationRow = Device_GetInfo(DevModelId.ToString)
          ' A model with no catalogue row, such as Unknown, quietly keeps just BACnet and shows no
          ' message.
          If DI IsNot Nothing Then
            ' Only rows flagged HasSABus add N2. For example, v10_01 with a model whose row has
            ' HasSABus set gives two entries, BACnet and then N2.
            If DI.HasSABus Then
              CommunicationTypes_Id = CommunicationTypes.N2
              list_Return.Add(CommunicationTypes_Id, mMain.Transl4Displ("CctBusTypes", "Label", CommunicationTypes_Id.ToString))
            End If
          End If

      End Select
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return list_Return
  End Function


  '*******************************************************
  '*** Model name getters for single devices
  '*******************************************************
  Public Shared Function Get_DevModelname_DIS1710() As DevModelNames
    ' Returns the DIS1710 model by assigning to the function name, which is VB's implicit return
    ' value. These shared getters need no instance and never touch the catalogue.
    Get_DevModelname_DIS1710 = DevModelNames.MS_DIS1710_0
  End Function


  ''' <summary>
  ''' Same pattern as the getter above: a fixed enum value and no lookup.
  ''' </summary>
  Public Shared Function Get_DevModelname_FAC2611() As DevModelNames
    Get_DevModelname_FAC2611 = DevModelNames.MS_FAC2611_0
  End Function


  Public Shared Function Get_DevModelname_FAC2612() As DevModelNames
    Get_DevModelname_FAC2612 = DevModelNames.MS_FAC2612_0
  End Function


  Public Shared Function Get_DevModelname_FAC3611() As DevModelNames
    Get_DevModelname_FAC3611 = DevModelNames.MS_FAC3611_0
  End Function


  '****************************************************************
  '*** fill the device info table
  '***
  Private Function FillDeviceInformationTable() As Boolean
    ' True only when every row below has been added without an exception.
    Dim SuccessReturn As Boolean = False

    Try
      '*************************************************************************
      '*** NEVER forget to set the ModelNameID and the ModelName correctly !!! ***
      '*************************************************************************
      mdt_DeviceInformation.Clear()

      ' The table is cleared first, so a second fill does not duplicate keys. The first argument
      ' of each row must equal the DevModelNames value of the same model, because every by-ID
      ' lookup uses FindByModelNameID with that number. Row order has no effect on
      ' FindByModelNameID. The row-scanning lookups, however, return the last matching row in this
      ' order.
      mdt_DeviceInformation.AddDeviceInformationRow(34, "JAB0410", "JAB0410", "I/O MODULE 4AO w Manual Override", "", "eb64ebfa3e39ba6b60e94e0f8059baa3", "eb64ebfa3e39ba6b60e94e0f8059baa3", 1, False, 670) '*** JAB0410 ***
      mdt_DeviceInformation.AddDeviceInformationRow(35, "JAB6610", "JAB6610", "I/O MODULE 4AI, 2BI, 4AO, 2RO", "", "278c5127a12be5e2f6ff44a71557c7fe", "278c5127a12be5e2f6ff44a71557c7fe", 1, False, 670) '*** JAB6610 ***
      mdt_DeviceInformation.AddDeviceInformationRow(36, "JDB1610", "JDB1610", "I/O MODULE 16BI w LEDs", "", "f4da75de72be01e901913fe9e8d47c3e", "f4da75de72be01e901913fe9e8d47c3e", 1, False, 670) '*** JDB1610 ***
      mdt_DeviceInformation.AddDeviceInformationRow(37, "JDB6410", "JDB6410", "I/O MODULE 6BI w LEDs, 2 Relay Pairs w H", "", "c68126aa0c6a114f46d16ec9d0ce46ff", "c68126aa0c6a114f46d16ec9d0ce46ff", 1, False, 670) '*** JDB6410 ***
      mdt_DeviceInformation.AddDeviceInformationRow(38, "JDB8010", "JDB8010", "I/O MODULE 8BI w LEDs", "", "4685ac5c4595323a196bf4a1741d8940", "4685ac5c4595323a196bf4a1741d8940", 1, False, 670) '*** JDB8010 ***
      mdt_DeviceInformation.AddDeviceInformationRow(39, "JDB8410", "JDB8410", "I/O MODULE 8BI w LEDs, 4 Relay w HOA", "", "f8d4091b267ada4a38a0c473ae1648aa", "f8d4091b267ada4a38a0c473ae1648aa", 1, False, 670) '*** JDB8410 ***
      ' Each row's arguments follow the column order of the typed table. Several rows reuse the
      ' same text in more than one column, and the scanning lookups compare against whatever text
      ' sits in the column they read.
      mdt_DeviceInformation.AddDeviceInformationRow(20, "MS-DIS1710-0", "MS-DIS1710", "Local Controller Display", "", "81ac2a1efa2febf93b4c4704b41bca69", "81ac2a1efa2febf93b4c4704b41bca69", 3, False, 640) '*** MS-DIS1710 ***
      mdt_DeviceInformation.AddDeviceInformationRow(1, "MS-FAC2611-0", "MS-FAC2611", "CTRL 6UI, 2BI, 3BO, 2AO, 4CO", "61f643407955006daa2527202e4492d4", "", "61f643407955006daa2527202e4492d4", 1, True, 194) '*** MS-FAC2611 ***
      mdt_DeviceInformation.AddDeviceInformationRow(2, "MS-FAC2612-0", "MS-FAC2612", "CTRL 5UI, 4BI, 5RO, 4CO", "78a2a49bb838005266291f0a8e9d3d7d", "", "78a2a49bb838005266291f0a8e9d3d7d", 1, True, 194) '*** MS-FAC2612 ***
      mdt_DeviceInformation.AddDeviceInformationRow(3, "MS-FAC3611-0", "MS-FAC3611", "CTRL 8UI, 6BI, 6BO, 6AO", "51c29076ccd9a0f7936ca7aa41f0d1c6", "", "51c29076ccd9a0f7936ca7aa41f0d1c6", 1, True, 194) '*** MS-FAC3611 ***
      mdt_DeviceInformation.AddDeviceInformationRow(4, "MS-FCU1611-0", "MS-FCU1611", "CTRL 2UI, 4BI, 3RO, 4BO, 1 LED driver (J", "afdf3ad9fa6f1b09c373c3489afad7df", "", "afdf3ad9fa6f1b09c373c3489afad7df", 1, True, 194) '*** MS-FCU1611 ***
      ' For these two models the second name text differs from the first, so a search by one name
      ' column and a search by the other need different strings.
      mdt_DeviceInformation.AddDeviceInformationRow(5, "MS-FEC1610-0", "MS-FEC16XX", "CTRL 2UI, 1BI, 3BO, 4CO", "fa092193fad530807b913b003d386c7a", "", "1aa2850ee82cc11e3ff2e55bb17c1ca3", 1, True, 194) '*** MS-FEC1610 ***
      mdt_DeviceInformation.AddDeviceInformationRow(6, "MS-FEC2610-0", "MS-FEC26XX", "CTRL 6UI, 2BI, 3BO, 2AO, 4CO", "149b24402758104dc1a9e67c0ef0a6c1", "", "cbbbb05bd546ed46254072d341819497", 1, True, 194) '*** MS-FEC2610 ***
      mdt_DeviceInformation.AddDeviceInformationRow(21, "MS-IOM1710-0", "MS-IOM171X", "I/O MODULE 4BI", "c34d87171ea183bbe7251b00d84f8bb0", "106039fb0721f862283186f8a5f187c6", "56c89d7ab5d927596892e5d2c5b5777d", 1, False, 598) '*** MS-IOM1710 ***
      mdt_DeviceInformation.AddDeviceInformationRow(22, "MS-IOM2710-0", "MS-IOM271X", "I/O MODULE 2UI, 2UO ,2BO", "d3e1d80ef0be2429b32ff895e1ac32df", "1eb15f4c0c75cf17b52cca0675a921a4", "2b195fc31770f4aa609887f2988cdad2", 1, False, 598) '*** MS-IOM2710 ***
      mdt_DeviceInformation.AddDeviceInformationRow(23, "MS-IOM2721-0", "MS-IOM2721", "I/O MODULE 8UI, 2AO", "1b58d1810d3aa45aba000ce5056ea475", "9139507b9a59cfe0dac9ca8f17e52bb4", "246fa876f47c9c3a63e2ab566a260c0b", 1, False, 598) '*** MS-IOM2721 ***
      mdt_DeviceInformation.AddDeviceInformationRow(24, "MS-IOM3710-0", "MS-IOM371X", "I/O MODULE  4UI, 4UO, 4BO", "9bef6876efaf7aeb745f39fb3c311dbe", "47f883e8e316d23154d5b5551886cd0f", "1c6a855962caab9de20fac0f3dc8c2ca", 1, False, 598) '*** MS-IOM3710 ***
      mdt_DeviceInformation.AddDeviceInformationRow(25, "MS-IOM3721-0", "MS-IOM3721", "I/O MODULE 16BI", "e7757e4620e3f765f390903d69ac55a2", "71a621fe31bc74dc6e5ab13eba612a09", "75ede1be4624392c76a652c34b89607d", 1, False, 598) '*** MS-IOM3721 ***
      mdt_DeviceInformation.AddDeviceInformationRow(26, "MS-IOM3731-0", "MS-IOM3731", "I/O MODULE 8BI, 8BO", "e28c546ed5e668db0ce1662be818e857", "2c1253676c970e54ec1de6c744e78b54", "339d6d6b8bd39194744d4931da6a4675", 1, False, 598) '*** MS-IOM3731 ***
      mdt_DeviceInformation.AddDeviceInformationRow(27, "MS-IOM3732-0", "MS-IOM3732", "I/O MODULE 8BI, 8BO", "2a7c24a70472c598e670b14f60a4a609", "2a7c24a70472c598e670b14f60a4a609", "2a7c24a70472c598e670b14f60a4a609", 1, False, 598) '*** MS-IOM3732 ***
      mdt_DeviceInformation.AddDeviceInformationRow(28, "MS-IOM4710-0", "MS-IOM471X", "I/O M 6UI, 2BI, 3BO, 2AO, 4CO", "63508e1cff5e852b00479b626eebdc93", "2b7fe124ff822afac0e91d8ea2e44a3e", "d908913695224f9eb5344a40c6060a75", 1, False, 598) '*** MS-IOM4710 ***
      mdt_DeviceInformation.AddDeviceInformationRow(7, "MS-NCE25", "MS-NCE25XX", "CTRL 10UI, 8BI, 7BO, 4AO, 4CO", "f9d02fc266a512fb8e8cbd5f966f9fbc", "", "f9d02fc266a512fb8e8cbd5f966f9fbc", 1, True, 194) '*** MS-NCE25 ***
      mdt_DeviceInformation.AddDeviceInformationRow(8, "MS-VAV1611-0", "MS-VAV1611", "CTRL 3UI, 4BI, 1AO, 1RO, 2BO, 1 LED driv", "f728a7bce2d4e1d04ccfd02b9248609e", "", "f728a7bce2d4e1d04ccfd02b9248609e", 1, True, 194) '*** MS-VAV1611 ***
      mdt_DeviceInformation.AddDeviceInformationRow(9, "MS-VMA1610-0", "MS-VMA1610", "VAV CTRL/ACT/DP, 1UI", "188cbf0fef4bae2aa006e6de7624efe9", "", "188cbf0fef4bae2aa006e6de7624efe9", 1, True, 194) '*** MS-VMA1610 ***
      mdt_DeviceInformation.AddDeviceInformationRow(10, "MS-VMA1615-0", "MS-VMA1615", "VAV CTRL/ACT/DP, 3UI, 2BO", "c1be9ab809f7184309104f6a725fd55e", "", "c1be9ab809f7184309104f6a725fd55e", 1, True, 194) '*** MS-VMA1615 ***
      mdt_DeviceInformation.AddDeviceInformationRow(11, "MS-VMA1617-0", "MS-VMA1617", "VAV CTRL/ACT/DP, 3UI, 2BO, RM Sensor", "dd507e5ad3ddc4f7b5dcd0e163ad32c2", "", "dd507e5ad3ddc4f7b5dcd0e163ad32c2", 1, True, 194) '*** MS-VMA1617 ***
      mdt_DeviceInformation.AddDeviceInformationRow(12, "MS-VMA1620-0", "MS-VMA1620", "VAV CTRL/ACT/DP, 1UI, 2CO, 3BO", "0eb1c3b6fdb27abfb83abbf58a3898a7", "", "0eb1c3b6fdb27abfb83abbf58a3898a7", 1, True, 194) '*** MS-VMA1620 ***
      mdt_DeviceInformation.AddDeviceInformationRow(13, "MS-VMA1626-0", "MS-VMA1626", "VAV CTRL/ACT, 3UI, 2CO, 3BO", "09b78568f96445467d5b071ce6c0706f", "", "09b78568f96445467d5b071ce6c0706f", 1, True, 194) '*** MS-VMA1626 ***
      mdt_DeviceInformation.AddDeviceInformationRow(14, "MS-VMA1628-0", "MS-VMA1628", "VAV CTRL/DP, 3UI, 2CO, 3BO", "a71dced3e2f66adb6f999de94e77b6c5", "", "a71dced3e2f66adb6f999de94e77b6c5", 1, True, 194) '*** MS-VMA1628 ***
      mdt_DeviceInformation.AddDeviceInformationRow(15, "MS-VMA1630-0", "MS-VMA1630", "VAV CTRL/ACT/DP, 3UI, 2CO, 3 BO", "3ea38feaa59ac42e0aa84c66496bdea7", "", "3ea38feaa59ac42e0aa84c66496bdea7", 1, True, 194) '*** MS-VMA1630 ***
      mdt_DeviceInformation.AddDeviceInformationRow(16, "MS-VMA1632-0", "MS-VMA1632", "VAV CTRL/ACT/DP, 3UI, 2CO, 3BO, RM Senso", "b52369bed26ef30597eaf35c77187aa2", "", "b52369bed26ef30597eaf35c77187aa2", 1, True, 194) '*** MS-VMA1632 ***
      mdt_DeviceInformation.AddDeviceInformationRow(17, "MS-VMA1656-0", "MS-VMA1656", "VAV CTRL/ACT, 3UI, 2CO, 3BO", "6b02573bb6489f97a26dfb0cd4732a58", "", "6b02573bb6489f97a26dfb0cd4732a58", 1, True, 194) '*** MS-VMA1656 ***
      mdt_DeviceInformation.AddDeviceInformationRow(18, "MS-VMA1826-0", "MS-VMA1826", "N2 VAV CTRL/ACT, 3UI, 2CO, 3BO, RM Senso", "5a7b9cbe436eaa68bae67d898fca3944", "", "5a7b9cbe436eaa68bae67d898fca3944", 1, True, 194) '*** MS-VMA1826 ***
      mdt_DeviceInformation.AddDeviceInformationRow(19, "MS-VMA1832-0", "MS-VMA1832", "N2 VAV CTRL/ACT/DP, 3UI, 2CO, 3BO, RM Se", "34807b5233afe8169350e2dc20f1070d", "", "34807b5233afe8169350e2dc20f1070d", 1, True, 194) '*** MS-VMA1832 ***
      ' These five rows follow the same layout. They are the entries that
      ' GetDeviceSABus_AddressRange treats per model or per class.
      mdt_DeviceInformation.AddDeviceInformationRow(29, "NetRCM", "NetRCM", "", "", "a0c3a8d91be9bd53da1c2725c0caeb26", "a0c3a8d91be9bd53da1c2725c0caeb26", 4, False, 254) '*** NetRCM ***
      mdt_DeviceInformation.AddDeviceInformationRow(30, "NetSensor", "NetSensor", "Network sensor", "", "ed8d2d1228842cbd1770115a6e4e0d97", "ed8d2d1228842cbd1770115a6e4e0d97", 4, False, 627) '*** NetSensor ***
      mdt_DeviceInformation.AddDeviceInformationRow(31, "NetSensorCO2", "NetSensorCO2", "Network CO2 sensor", "", "d268cb109ce2d7f56bee6f4594064dc0", "d268cb109ce2d7f56bee6f4594064dc0", 4, False, 627) '*** NetSensorCO2 ***
      mdt_DeviceInformation.AddDeviceInformationRow(32, "NetSensorDuct", "NetSensorDuct", "Network duct sensor", "", "578175d05edd7b92e36083ce1b912c87", "578175d05edd7b92e36083ce1b912c87", 4, False, 627) '*** NetSensorDuct ***
      mdt_DeviceInformation.AddDeviceInformationRow(33, "NetVSD", "NetVSD", "", "", "ae7e3e44906d0ab9d43f8a7b028a6049", "ae7e3e44906d0ab9d43f8a7b028a6049", 4, False, 632) '*** NetVSD ***

      ' This is reached only if every Add succeeded. A failure part way through leaves the rows
      ' added so far in the table and returns False.
      SuccessReturn = True
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return SuccessReturn
  End Function


  Public ReadOnly Property DeviceInformation() As DataSet_Definitions.DeviceInformationDataTable
    Get
      ' Returns the live table, not a copy, so rows changed or removed by a caller affect every
      ' later lookup on this instance.
      Return mdt_DeviceInformation
    End Get
  End Property


  '*******************************************************
  '*** Get Device-Information (full row)
  '*******************************************************
  ' By DeviceModelName ID
  '
  Public Function Device_GetInfo(ByVal DevModelNameID As String) As DataSet_Definitions.DeviceInformationRow
    ' Nothing is returned when the text matches no enum member name and also when an exception
    ' occurs.
    Dim dr_Return As DataSet_Definitions.DeviceInformationRow = Nothing

    Try
      Dim DeviceModelEnumId As DevModelNames = DevModelNames.Unknown
      ' [Enum].GetValues returns the members in numeric order. Each value is read as an Integer
      ' here and assigned back to the enum when it matches.
      For Each DevModelNameIdEnum As Integer In [Enum].GetValues(GetType(DevModelNames))
        ' StrComp with CompareMethod.Text ignores case, so "ms_fac2611_0" matches MS_FAC2611_0
        ' (1). Text written with hyphens, such as "MS-FAC2611-0", does not match any underscore
        ' name, so it leaves Unknown in place.
        If (StrComp(DevModelNameID, [Enum].GetName(GetType(DevModelNames), DevModelNameIdEnum), CompareMethod.Text) = 0) Then
          DeviceModelEnumId = DevModelNameIdEnum
          Exit For
        End If
      Next

      ' With Unknown (0) there is no row, so the result is Nothing and no message is shown. A
      ' caller must check for Nothing.
      dr_Return = mdt_DeviceInformation.FindByModelNameID(DeviceModelEnumId)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dr_Return
  End Function

  '*******************************************************
  '*** Get Device-Information (full row)
  '*******************************************************
  ' By DeviceModelNameEnum (the only/best way)
  '*******************************************************
  '
  Public Function Device_GetInfo(ByVal DevModelNameID As DevModelNames) As DataSet_Definitions.DeviceInformationRow
    Dim dr_Return As DataSet_Definitions.DeviceInformationRow = Nothing

    Try
      ' A direct key lookup. Unknown or any number without a row gives Nothing and no message,
      ' unlike the single-field getters below, which do show a message.
      dr_Return = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dr_Return
  End Function
  '
  '*** Get Device-Information (full row), by ItemLibraryId
  Public Function Device_GetInfo_ByItemLibraryId(ByVal DevModelNameID As String) As DataSet_Definitions.DeviceInformationRow
    ' Nothing is returned when neither the enum name nor the library-item search finds a model.
    Dim dr_Return As DataSet_Definitions.DeviceInformationRow = Nothing

    Try
      ' Matches the text against DevModelNames member names in the same way as
      ' Device_GetInfo(String); if no name matches, the text is looked up as a library item id.
      ' The row is then found by ModelNameID. No match gives Nothing.
      Dim DeviceModelEnumId As DevModelNames = DevModelNames.Unknown
      For Each DevModelNameIdEnum As Integer In [Enum].GetValues(GetType(DevModelNames))
        ' Uses the same case-insensitive enum-name test as Device_GetInfo(String).
        If (StrComp(DevModelNameID, [Enum].GetName(GetType(DevModelNames), DevModelNameIdEnum), CompareMethod.Text) = 0) Then
          DeviceModelEnumId = DevModelNameIdEnum
          Exit For
        End If
      Next

      If DeviceModelEnumId = DevModelNames.Unknown Then
        DeviceModelEnumId = Device_GetModelNameID_ByLibraryItemID(DevModelNameID)
      End If

      dr_Return = mdt_DeviceInformation.FindByModelNameID(DeviceModelEnumId)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dr_Return
  End Function


  '*******************************************************
  '*** Check 'has SA-bus' by DeviceModelName ID
  '*******************************************************
  '
  Friend Function Device_HasSABus(ByVal DevModelNameID As DevModelNames) As Boolean
    ' False is returned both for a model without an SA bus and for a model missing from the
    ' catalogue, so the two cases look the same to a caller.
    Dim HasSABusReturn As Boolean = False

    Try
      ' A missing row is reported with a message before the early exit.
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        ' Exit Function returns the implicit function value, which for a Boolean defaults to
        ' False. That matches HasSABusReturn at this point.
        Exit Function
      End If

      ' The flag is read directly from the row. This is the same flag that decides whether
      ' GetSupportedCommunicationTypes offers N2.
      HasSABusReturn = diRow.HasSABus

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return HasSABusReturn
  End Function


  ' Get Device Description by DeviceModelName
  '
  Public Function Device_GetDescription(ByVal DevModelNameID As DevModelNames) As String
    ' An empty string is returned both for a missing row and after an exception. It cannot be told
    ' apart from a row whose description is empty.
    Dim DescriptionReturn As String = ""

    Try
      ' The same pattern as every single-field getter below: find the row by ID, report a missing
      ' row, otherwise copy one column.
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return DescriptionReturn
      End If

      DescriptionReturn = diRow.Description

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return DescriptionReturn
  End Function


  '***********************************************
  '*** By ModelNameID
  Friend Function Device_GetLibraryPartID_FCBus(ByVal DevModelNameID As DevModelNames) As String
    ' Returns the row's FC-bus library part ID. Device_GetModelNameID_ByFcBusLibraryPartID does
    ' the reverse lookup.
    Dim LibraryPartID_Return As String = ""

    Try
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return LibraryPartID_Return
      End If

      ' Rows whose FC-bus ID column is empty give an empty string here without a message.
      LibraryPartID_Return = diRow.LibraryPartID_FCBus

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return LibraryPartID_Return
  End Function


  '***********************************************
  '*** By ModelNameID
  Friend Function Device_GetLibraryPartID_SABus(ByVal DevModelNameID As DevModelNames) As String
    ' Returns the row's SA-bus library part ID. Device_GetModelNameID_BySABusLibraryPartID does
    ' the reverse lookup.
    Dim LibraryPartID_Return As String = ""

    Try
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return LibraryPartID_Return
      End If

      ' Rows whose SA-bus ID column is empty give an empty string here without a message.
      LibraryPartID_Return = diRow.LibraryPartID_SABus

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return LibraryPartID_Return
  End Function


  '**************************************************
  '*** BACnet library-item-id by ModelNameID
  Friend Function Device_GetLibraryItemID(ByVal DevModelNameID As DevModelNames) As String
    ' Returns the row's LibraryItemId. Device_GetModelNameID_ByLibraryItemID does the reverse
    ' lookup, and Device_GetInfo_ByItemLibraryId uses that reverse lookup as its fallback.
    Dim LibItemId_Return As String = ""

    Try
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return LibItemId_Return
      End If

      LibItemId_Return = diRow.LibraryItemId

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return LibItemId_Return
  End Function


  '***********************************************
  '*** Get ModelName (MS-XXX...)
  Public Function Device_GetModelName(ByVal DevModelNameID As DevModelNames) As String
    ' Returns the ModelName column. Device_GetModelNameID_ByModelName does the reverse lookup.
    Dim ModelNameReturn As String = ""

    Try
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return ModelNameReturn
      End If

      ModelNameReturn = diRow.ModelName

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return ModelNameReturn
  End Function


  '***********************************************
  '*** Get DisplayModelName
  Public Function Device_GetModelName_Display(ByVal DevModelNameID As DevModelNames) As String
    ' Returns the DisplayModelName column. Device_GetModelNameID_ByDisplayModelName does the
    ' reverse lookup.
    Dim ModelNameReturn As String = ""

    Try
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return ModelNameReturn
      End If

      ModelNameReturn = diRow.DisplayModelName

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return ModelNameReturn
  End Function


  '*********************************************************************************
  '*********************************************************************************
  '*** GET DEVICE-TYPE !!! ***
  '*********************************************************************************
  '*********************************************************************************
  Public Function Device_GetDeviceType(ByVal DevModelNameID As DevModelNames) As HWDevice.HWTypes
    ' Unknown is returned for a missing row and after an exception.
    Dim DeviceTypeReturn As HWDevice.HWTypes = HWDevice.HWTypes.Unknown

    Try
      Dim diRow As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DevModelNameID)
      If diRow Is Nothing Then
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't have information regarding ModelNameID '" & DevModelNameID.ToString & "'")
        Return DeviceTypeReturn
      End If

      ' The stored number is converted straight to HWDevice.HWTypes. A stored value that is not a
      ' member of that enum still passes through as a plain number.
      DeviceTypeReturn = CType(diRow.DeviceType, HWDevice.HWTypes)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return DeviceTypeReturn
  End Function

  '*****************************************
  '*** Get DeviceModelNameID by ModelName
  '
  Public Function Device_GetModelNameID_ByModelName(ByVal ModelNameCAF As String) As DevModelNames
    ' Unknown is returned when no row matches, including when the input is empty and no ModelName
    ' is empty.
    Dim DeviceModelNameIdReturn As DevModelNames = DevModelNames.Unknown

    Try
      ' Every row is checked and nothing stops the loop early, so if several rows share a
      ' ModelName, the last one in table order wins.
      For Each dRow As DataSet_Definitions.DeviceInformationRow In mdt_DeviceInformation
        ' The comparison upper-cases both sides, so it ignores case but needs the exact
        ' characters, hyphens included.
        If UCase(dRow.ModelName) = UCase(ModelNameCAF) Then
          ' A matching row is taken only if its ModelNameID is a defined DevModelNames member.
          ' Otherwise the earlier result, or Unknown, is kept.
          If Not String.IsNullOrEmpty([Enum].GetName(GetType(DevModelNames), dRow.ModelNameID)) Then
            DeviceModelNameIdReturn = dRow.ModelNameID
          End If
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return DeviceModelNameIdReturn
  End Function


  '***************************************************************
  '*** Get DeviceModelNameID by ModelNameDisplay !!! ***
  '*** (this is needed (for ex. for the 2-0xx devices with suffix)
  '***************************************************************
  '
  Public Function Device_GetModelNameID_ByDisplayModelName(ByVal ModelNameDisplay As String) As DevModelNames
    ' Works like Device_GetModelNameID_ByModelName but compares the DisplayModelName column, so
    ' the same text can give different results in the two methods.
    Dim DeviceModelNameIdReturn As DevModelNames = DevModelNames.Unknown

    Try
      ' Scans every row and keeps the last valid match.
      For Each dRow As DataSet_Definitions.DeviceInformationRow In mdt_DeviceInformation
        If UCase(dRow.DisplayModelName) = UCase(ModelNameDisplay) Then
          If Not String.IsNullOrEmpty([Enum].GetName(GetType(DevModelNames), dRow.ModelNameID)) Then
            DeviceModelNameIdReturn = dRow.ModelNameID
          End If
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return DeviceModelNameIdReturn
  End Function


  '****************************************************
  '*** Get DeviceModelNameID, by ItemLibraryID !!! ***
  '****************************************************
  Public Function Device_GetModelNameID_ByLibraryItemID(ByVal LibraryItemID As String) As DevModelNames
    ' Unknown is the result for empty input, for no match and after an exception.
    Dim ModelNameIDReturn As DevModelNames = DevModelNames.Unknown

    Try
      If String.IsNullOrEmpty(LibraryItemID) Then
        ' Exit Function returns the implicit function value, whose default is 0, which is
        ' DevModelNames.Unknown. No message is shown for empty input.
        Exit Function
      End If

      ' All rows are scanned and the last match wins. Unlike the name lookups, this one does not
      ' check the ID against the enum.
      For Each dRow As DataSet_Definitions.DeviceInformationRow In mdt_DeviceInformation
        ' The comparison ignores case. If several rows hold the same LibraryItemId, the row added
        ' last in FillDeviceInformationTable decides the result.
        If UCase(dRow.LibraryItemId) = UCase(LibraryItemID) Then
          ModelNameIDReturn = dRow.ModelNameID
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return ModelNameIDReturn
  End Function


  '******************************************************************
  '*** Get DeviceModelNameID, by FC-Bus Library-Part-ID (DDCxxx) !!!
  '******************************************************************
  Public Function Device_GetModelNameID_ByFcBusLibraryPartID(ByVal LibraryPartID As String) As DevModelNames
    ' Unknown is the result for empty input, for no match and after an exception.
    Dim ModelNameIDReturn As DevModelNames = DevModelNames.Unknown

    Try
      If String.IsNullOrEmpty(LibraryPartID) Then
        ' Exit Function here returns the default enum value 0, which is Unknown. Exiting early
        ' also means rows with an empty FC-bus ID can never be matched by an empty string.
        Exit Function
      End If

      ' Scans every row. The last row whose FC-bus part ID matches, ignoring case, wins.
      For Each dRow As DataSet_Definitions.DeviceInformationRow In mdt_DeviceInformation
        If UCase(dRow.LibraryPartID_FCBus) = UCase(LibraryPartID) Then
          ModelNameIDReturn = dRow.ModelNameID
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return ModelNameIDReturn
  End Function

  '******************************************************************
  '*** Get DeviceModelNameID, by SA-Bus Library-Part-ID (DDCxxx) !!!
  '******************************************************************
  Public Function Device_GetModelNameID_BySABusLibraryPartID(ByVal LibraryPartID As String) As DevModelNames
    ' Unknown is the result for empty input, for no match and after an exception.
    Dim ModelNameIDReturn As DevModelNames = DevModelNames.Unknown

    Try
      If String.IsNullOrEmpty(LibraryPartID) Then
        ' Exit Function here returns the default enum value 0, which is Unknown. Exiting early
        ' also means rows with an empty SA-bus ID can never be matched by an empty string.
        Exit Function
      End If

      ' Scans every row. The last row whose SA-bus part ID matches, ignoring case, wins.
      For Each dRow As DataSet_Definitions.DeviceInformationRow In mdt_DeviceInformation
        If UCase(dRow.LibraryPartID_SABus) = UCase(LibraryPartID) Then
          ModelNameIDReturn = dRow.ModelNameID
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return ModelNameIDReturn
  End Function


  '*********************************************************************
  '*********************************************************************
  '*********************************************************************
  '**** NOW THE GET-DEVICES-BY-CCTVER-FUNCTIONS !!!
  '*********************************************************************
  '*********************************************************************
  '*********************************************************************
  '******************************************************************
  '*** get list of supported devices for FC-bus from CCT-Version
  '***
  Public Function GetSupportedDevices_FCBus(ByVal CCTVer As mCCTVersions.CCTVersions) As DataSet_Definitions.FCBusDevicesDataTable
    ' The table created here is returned unchanged, and so empty, for any version without its own
    ' list builder.
    Dim dt_Return As New DataSet_Definitions.FCBusDevicesDataTable

    Try
      ' Only five versions have a builder: v10_01, v10_00, v06_00, v05_03 and v05_00. Any other
      ' value, such as v10_02 or v05_01, shows a message and returns the empty table.
      Select Case CCTVer
        Case mCCTVersions.CCTVersions.v10_01
          '*** Ver 10.1 format ***
          dt_Return = GetSupportedDevices_FCBus_Ver10_1()

        Case mCCTVersions.CCTVersions.v10_00 '*** Ver 10.0 format ***
          dt_Return = GetSupportedDevices_FCBus_Ver10_0()

        Case mCCTVersions.CCTVersions.v06_00 '*** Ver 6.0 format ***
          dt_Return = GetSupportedDevices_FCBus_Ver6_0()

        Case mCCTVersions.CCTVersions.v05_03 '*** Ver 5.3 format ***
          dt_Return = GetSupportedDevices_FCBus_Ver5_3()

        Case mCCTVersions.CCTVersions.v05_00 '*** Ver 5.0 format ***
          dt_Return = GetSupportedDevices_FCBus_Ver5_0()

        Case Else
          ' Reports the version name through ErrHnd. The caller still gets a valid, empty table,
          ' not Nothing.
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't know what to do for CCT version '" & CCTVer.ToString & "'")
      End Select
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Builds a fresh FC-bus device table from a fixed model list. The rows come out in list order,
  ''' not in catalogue order.
  ''' </summary>
  Private Function GetSupportedDevices_FCBus_Ver10_1() As DataSet_Definitions.FCBusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.FCBusDevicesDataTable

    Try
      ' 23 models. This is the v10_00 list plus MS_IOM3732_0.
      Dim ModelNamesList_FCBus__Ver10_1 As New List(Of DevModelNames) From {DevModelNames.MS_FAC2611_0, DevModelNames.MS_FAC2612_0, DevModelNames.MS_FAC3611_0, DevModelNames.MS_FCU1611_0, DevModelNames.MS_FEC1610_0, DevModelNames.MS_FEC2610_0, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM3732_0, DevModelNames.MS_IOM4710_0, DevModelNames.MS_NCE25, DevModelNames.MS_VAV1611_0, DevModelNames.MS_VMA1610_0, DevModelNames.MS_VMA1615_0, DevModelNames.MS_VMA1617_0, DevModelNames.MS_VMA1620_0, DevModelNames.MS_VMA1630_0, DevModelNames.MS_VMA1632_0, DevModelNames.MS_VMA1832_0}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_FCBus__Ver10_1
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A listed model with no catalogue row is reported and skipped, so the result can have
        ' fewer rows than the list.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            ' Copies five catalogue columns, including HasSABus. The SA-bus tables do not carry
            ' that column.
            dt_Return.AddFCBusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .HasSABus, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder as for v10_01, using the v10_00 model list.
  ''' </summary>
  Private Function GetSupportedDevices_FCBus_Ver10_0() As DataSet_Definitions.FCBusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.FCBusDevicesDataTable

    Try
      ' 22 models. This is the v10_01 list without MS_IOM3732_0.
      Dim ModelNamesList_FCBus__Ver10_0 As New List(Of DevModelNames) From {DevModelNames.MS_FAC2611_0, DevModelNames.MS_FAC2612_0, DevModelNames.MS_FAC3611_0, DevModelNames.MS_FCU1611_0, DevModelNames.MS_FEC1610_0, DevModelNames.MS_FEC2610_0, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM4710_0, DevModelNames.MS_NCE25, DevModelNames.MS_VAV1611_0, DevModelNames.MS_VMA1610_0, DevModelNames.MS_VMA1615_0, DevModelNames.MS_VMA1617_0, DevModelNames.MS_VMA1620_0, DevModelNames.MS_VMA1630_0, DevModelNames.MS_VMA1632_0, DevModelNames.MS_VMA1832_0}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_FCBus__Ver10_0
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddFCBusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .HasSABus, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder, using the v06_00 model list.
  ''' </summary>
  Private Function GetSupportedDevices_FCBus_Ver6_0() As DataSet_Definitions.FCBusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.FCBusDevicesDataTable

    Try
      ' 20 models. This is the v10_00 list without MS_FAC3611_0 and MS_FCU1611_0.
      Dim ModelNamesList_FCBus__Ver6_0 As New List(Of DevModelNames) From {DevModelNames.MS_FAC2611_0, DevModelNames.MS_FAC2612_0, DevModelNames.MS_FEC1610_0, DevModelNames.MS_FEC2610_0, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM4710_0, DevModelNames.MS_NCE25, DevModelNames.MS_VAV1611_0, DevModelNames.MS_VMA1610_0, DevModelNames.MS_VMA1615_0, DevModelNames.MS_VMA1617_0, DevModelNames.MS_VMA1620_0, DevModelNames.MS_VMA1630_0, DevModelNames.MS_VMA1632_0, DevModelNames.MS_VMA1832_0}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_FCBus__Ver6_0
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddFCBusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .HasSABus, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder, using the v05_03 model list.
  ''' </summary>
  Private Function GetSupportedDevices_FCBus_Ver5_3() As DataSet_Definitions.FCBusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.FCBusDevicesDataTable

    Try
      ' 14 models. Compared with v06_00 it drops MS_VAV1611_0 and every VMA except MS_VMA1610_0
      ' and MS_VMA1620_0.
      Dim ModelNamesList_FCBus__Ver5_3 As New List(Of DevModelNames) From {DevModelNames.MS_FAC2611_0, DevModelNames.MS_FAC2612_0, DevModelNames.MS_FEC1610_0, DevModelNames.MS_FEC2610_0, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM4710_0, DevModelNames.MS_NCE25, DevModelNames.MS_VMA1610_0, DevModelNames.MS_VMA1620_0}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_FCBus__Ver5_3
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddFCBusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .HasSABus, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder, using the v05_00 model list.
  ''' </summary>
  Private Function GetSupportedDevices_FCBus_Ver5_0() As DataSet_Definitions.FCBusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.FCBusDevicesDataTable

    Try
      ' 9 models: no FAC devices, and only four of the I/O modules.
      Dim ModelNamesList_FCBus__Ver5_0 As New List(Of DevModelNames) From {DevModelNames.MS_FEC1610_0, DevModelNames.MS_FEC2610_0, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM4710_0, DevModelNames.MS_NCE25, DevModelNames.MS_VMA1610_0, DevModelNames.MS_VMA1620_0}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_FCBus__Ver5_0
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddFCBusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .HasSABus, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  '******************************************************************
  '*** get list of supported devices for SA-bus from CCT-Version
  '***
  Public Function GetSupportedDevices_SABus(ByVal CCTVer As mCCTVersions.CCTVersions) As DataSet_Definitions.SABusDevicesDataTable
    ' The table created here is returned empty for any version without its own SA-bus builder.
    Dim dt_Return As New DataSet_Definitions.SABusDevicesDataTable

    Try
      ' The same five versions as GetSupportedDevices_FCBus have builders here. Any other version
      ' shows a message and returns the empty table.
      Select Case CCTVer
        Case mCCTVersions.CCTVersions.v10_01 '*** Ver 10.1 format ***
          dt_Return = GetSupportedDevices_SABus_Ver10_1()

        Case mCCTVersions.CCTVersions.v10_00 '*** Ver 10.0 format ***
          dt_Return = GetSupportedDevices_SABus_Ver10_0()

        Case mCCTVersions.CCTVersions.v06_00 '*** Ver 6.0 format ***
          dt_Return = GetSupportedDevices_SABus_Ver6_0()

        Case mCCTVersions.CCTVersions.v05_03 '*** Ver 5.3 format ***
          dt_Return = GetSupportedDevices_SABus_Ver5_3()

        Case mCCTVersions.CCTVersions.v05_00 '*** Ver 5.0 format ***
          dt_Return = GetSupportedDevices_SABus_Ver5_0()

        Case Else
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Don't know what to do for CCT version '" & CCTVer.ToString & "'")
      End Select
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function

  ''' <summary>
  ''' Builds a fresh SA-bus device table from a fixed model list, with rows in list order.
  ''' </summary>
  Private Function GetSupportedDevices_SABus_Ver10_1() As DataSet_Definitions.SABusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.SABusDevicesDataTable

    Try
      ' 19 models. Compared with v10_00 it adds JDB1610 and MS_IOM3732_0.
      Dim ModelNamesList_SABus__Ver10_1 As New List(Of DevModelNames) From {DevModelNames.JAB0410, DevModelNames.JAB6610, DevModelNames.JDB1610, DevModelNames.JDB6410, DevModelNames.JDB8010, DevModelNames.JDB8410, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM3732_0, DevModelNames.MS_IOM4710_0, DevModelNames.NetRCM, DevModelNames.NetSensor, DevModelNames.NetSensorCO2, DevModelNames.NetSensorDuct, DevModelNames.NetVSD}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_SABus__Ver10_1
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            ' SA-bus rows carry four columns. HasSABus is not copied here, unlike in the FC-bus
            ' builders.
            dt_Return.AddSABusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder as for v10_01, using the v10_00 model list.
  ''' </summary>
  Private Function GetSupportedDevices_SABus_Ver10_0() As DataSet_Definitions.SABusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.SABusDevicesDataTable

    Try
      ' 17 models, the same set as the v06_00 list.
      Dim ModelNamesList_SABus__Ver10_0 As New List(Of DevModelNames) From {DevModelNames.JAB0410, DevModelNames.JAB6610, DevModelNames.JDB6410, DevModelNames.JDB8010, DevModelNames.JDB8410, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM4710_0, DevModelNames.NetRCM, DevModelNames.NetSensor, DevModelNames.NetSensorCO2, DevModelNames.NetSensorDuct, DevModelNames.NetVSD}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_SABus__Ver10_0
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddSABusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder, using the v06_00 model list.
  ''' </summary>
  Private Function GetSupportedDevices_SABus_Ver6_0() As DataSet_Definitions.SABusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.SABusDevicesDataTable

    Try
      ' 17 models, identical to the v10_00 list, so both versions produce the same rows.
      Dim ModelNamesList_SABusMS_Ver6_0 As New List(Of DevModelNames) From {DevModelNames.JAB0410, DevModelNames.JAB6610, DevModelNames.JDB6410, DevModelNames.JDB8010, DevModelNames.JDB8410, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM4710_0, DevModelNames.NetRCM, DevModelNames.NetSensor, DevModelNames.NetSensorCO2, DevModelNames.NetSensorDuct, DevModelNames.NetVSD}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_SABusMS_Ver6_0
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddSABusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder, using the v05_03 model list.
  ''' </summary>
  Private Function GetSupportedDevices_SABus_Ver5_3() As DataSet_Definitions.SABusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.SABusDevicesDataTable

    Try
      ' 16 models. This is the v06_00 list without NetRCM.
      Dim ModelNamesList_SABus__Ver5_3 As New List(Of DevModelNames) From {DevModelNames.JAB0410, DevModelNames.JAB6610, DevModelNames.JDB6410, DevModelNames.JDB8010, DevModelNames.JDB8410, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM2721_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM3721_0, DevModelNames.MS_IOM3731_0, DevModelNames.MS_IOM4710_0, DevModelNames.NetSensor, DevModelNames.NetSensorCO2, DevModelNames.NetSensorDuct, DevModelNames.NetVSD}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_SABus__Ver5_3
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddSABusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  ''' <summary>
  ''' Same builder, using the v05_00 model list.
  ''' </summary>
  Private Function GetSupportedDevices_SABus_Ver5_0() As DataSet_Definitions.SABusDevicesDataTable
    Dim dt_Return As New DataSet_Definitions.SABusDevicesDataTable

    Try
      ' 12 models. Compared with v05_03 it drops MS_IOM2721_0, MS_IOM3721_0, MS_IOM3731_0 and
      ' NetVSD.
      Dim ModelNamesList_SABus__Ver5_0 As New List(Of DevModelNames) From {DevModelNames.JAB0410, DevModelNames.JAB6610, DevModelNames.JDB6410, DevModelNames.JDB8010, DevModelNames.JDB8410, DevModelNames.MS_IOM1710_0, DevModelNames.MS_IOM2710_0, DevModelNames.MS_IOM3710_0, DevModelNames.MS_IOM4710_0, DevModelNames.NetSensor, DevModelNames.NetSensorCO2, DevModelNames.NetSensorDuct}

      For Each DeviceModelName_Coll As DevModelNames In ModelNamesList_SABus__Ver5_0
        Dim DI As DataSet_Definitions.DeviceInformationRow = mdt_DeviceInformation.FindByModelNameID(DeviceModelName_Coll)
        ' A missing catalogue row is reported and skipped.
        If DI Is Nothing Then
          ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "No information in the DeviceInfoTable for ModelName '" & DeviceModelName_Coll.ToString & "'")
        Else
          With DI
            dt_Return.AddSABusDevicesRow(.ModelNameID, .ModelName, .DisplayModelName, .ClassID)
          End With
        End If
      Next

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return dt_Return
  End Function


  '********************************
  '*** Get SA-Bus address range ***
  '********************************
  '*** Static values per class id
  '
  Public Function GetDeviceSABus_AddressRange(ByVal ClassID As mCAF_XML.CAFObj_ClassIDs, ByVal DevModelName As DevModelNames) As SABusAddrRange
    ' The range depends mainly on the class ID. The model name matters only for network sensors.
    Dim AddrRange_Return As New SABusAddrRange

    Try
      '*** Default range for all other class ids ***
      '
      AddrRange_Return.MinAddr = 4
      ' These defaults of 4 to 255 are kept for every class ID not listed below. They are also
      ' kept for a sensor model the inner Select does not list.
      AddrRange_Return.MaxAddr = 255

      Select Case ClassID
        ' I/O modules of this class get the lower half of the default range, 4 to 127.
        Case mCAF_XML.CAFObj_ClassIDs.Dev_JCIIOModulesOnSABus
          AddrRange_Return.MinAddr = 4
          AddrRange_Return.MaxAddr = 127
        Case mCAF_XML.CAFObj_ClassIDs.Dev_LocalDisplOnSABus
          ' Min and max are equal, so only address 3 is allowed. This is the only range that
          ' starts below 4.
          AddrRange_Return.MinAddr = 3
          AddrRange_Return.MaxAddr = 3
        Case mCAF_XML.CAFObj_ClassIDs.Dev_RomutecIOModulesOnSABus
          ' This class gets the upper half, 128 to 255, so it cannot overlap the 4 to 127 range
          ' above.
          AddrRange_Return.MinAddr = 128
          AddrRange_Return.MaxAddr = 255
        Case mCAF_XML.CAFObj_ClassIDs.DevNet_RCM
          AddrRange_Return.MinAddr = 199
          AddrRange_Return.MaxAddr = 214
        ' For example, DevNet_Sens with NetSensorCO2 gives 212 to 219. DevNet_Sens with any other
        ' model keeps the default 4 to 255.
        Case mCAF_XML.CAFObj_ClassIDs.DevNet_Sens
          '*** Only for sensors we need ModelName !!! ***
          Select Case DevModelName
            ' The three sensor ranges overlap. For example, 212 lies inside all of them.
            Case DevModelNames.NetSensor
              AddrRange_Return.MinAddr = 199
              AddrRange_Return.MaxAddr = 215
            Case DevModelNames.NetSensorCO2
              AddrRange_Return.MinAddr = 212
              AddrRange_Return.MaxAddr = 219
            Case DevModelNames.NetSensorDuct
              AddrRange_Return.MinAddr = 204
              AddrRange_Return.MaxAddr = 211
          End Select
        Case mCAF_XML.CAFObj_ClassIDs.DevNet_VSD
          ' 204 to 254 overlaps the NetSensorDuct range of 204 to 211 and part of the NetSensor
          ' range.
          AddrRange_Return.MinAddr = 204
          AddrRange_Return.MaxAddr = 254
      End Select

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
    End Try

    Return AddrRange_Return
  End Function

End Class
