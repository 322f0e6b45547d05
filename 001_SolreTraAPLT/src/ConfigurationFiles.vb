#Region " Option Statements "

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region " Public Enums "

''' <summary>
''' This enum is backed by Byte, so its members are 0 and 1.
''' </summary>
Public Enum TransferType As Byte
	''' <summary>
	''' Update Binaries, Setup files, Version definition files, DIDI updates
	''' </summary>
	FixedFiles

	''' <summary>
	''' Update firmware files and switch versions
	''' </summary>
	BackgroundAndSwitch
End Enum

''' <summary>
''' Defines the physical transfer type
''' </summary>
Public Enum TrunkType
	''' <summary>
	''' MSTP is 0 and BACnetIP is 1, so MSTP is the default of an unset field.
	''' </summary>
	MSTP
	BACnetIP
End Enum

#End Region

#Region " Public Structures "

Public Module mCCTVersions

	''' <summary>
	''' Enumeration of CCT version numbers
	''' </summary>
	Public Enum CCTVersions

		''' <summary>
		''' Each member encodes major * 1000 + minor, so v10_04 = 10004 is major 10, minor 4.
		''' Numeric comparison therefore orders versions, and Unknown (0) sorts below all of
		''' them and is the value of an unset field.
		''' </summary>
		Unknown = 0

		''' <summary>
		''' Introduced arrangement of MBF and MDF
		''' </summary>
		v03_00 = 3000

		''' <summary>
		''' Fix corruption between Bachana-Georgian font
		''' </summary>
		v03_01 = 3001

		''' <summary>
		''' Resolve Personalization.Individualization issue for NP
		''' </summary>
		v04_00 = 4000

		''' <summary>
		''' VA ODBC driver expansion
		''' </summary>
		v04_01 = 4001

		''' <summary>
		''' DIDIs migration to new binaries
		''' </summary>
		v05_00 = 5000

		''' <summary>
		''' AP and AS combine in one binary
		''' </summary>
		v05_01 = 5001

		''' <summary>
		''' BV Data format changed
		''' </summary>
		v05_03 = 5003

		''' <summary>
		''' Introduced single file transfer
		'''</summary>
		v06_00 = 6000

		''' <summary>
		''' Single file transfer, control program Objects on VAs
		''' </summary>
		v10_00 = 10000

		''' <summary>
		''' NOENG-4664 controller reset issue while sending AM environment, adding folder reload at beginning
		''' </summary>
		v10_01 = 10001

		''' <summary>
		''' Itented XML to match CCT indentation. Corrupted CFM Notepad++'s hexa
		''' </summary>
		v10_02 = 10002

		''' <summary>
		''' NOENG-3048: Logging folder for CCT backout
		''' </summary>
		v10_04 = 10004

	End Enum

	''' <summary>
	''' Version Information
	''' </summary>
	Public Structure VersionInfo

		''' <summary>
		''' Because this is a Structure, assignment copies all three fields. VersionText stays
		''' Nothing until it is set.
		''' </summary>
		Public Major As Integer
		Public Minor As Integer
		Public VersionText As String


	End Structure

End Module

#End Region

#Region "Device properties not defined "
Public Module mNetworkDevices
	Public Enum NetRCMIO_PropIDs
		''' <summary>
		''' Several numbers here (941, 63845, 795, 3818, 3819, 641, 620) are also used in
		''' NetSensIO_PropIDs. Changing one enum without the other makes them disagree.
		''' </summary>
		Unknown = 0
		ZoneTemperature = 941
		RelativeHumidity = 63845

		LocalSetpoint = 1118
		OffsetSetpoint = 1119
		ZeroEnergyBand = 1124

		SupervisorControlStatus = 1160
		LocalSetpointLocation = 1125

		HeatingCoolingStatus = 1128

		CarbonDioxide = 795
		TemperatureDisplay = 3617
		OccupancyDisplay = 1126
		FanSpeedDisplay = 1155
		FanOnlyStatus = 1152
		EnergySavingStatus = 1154

		HeatingSetpoint = 937
		CoolingSetpoint = 939

		OccupancyRequest = 3818
		FanSpeedRequest = 3819

		OutdoorAirTemp = 32092
		SignalStrength = 641
		LowBattery = 620

	End Enum


	Public Enum NetSensIO_PropIDs
		Unknown = 0
		ZoneTemp = 941
		RelativeHumidity = 63845
		CarbonDioxide = 795
		OccStatusDisplay = 3619
		FanStatusDisplay = 3618
		SetpointRequest = 3817
		OccupancyRequest = 3818
		FanSpeedRequest = 3819
		OccupancyStatus = 50210
		SignalStrength = 641
		LowBattery = 620

	End Enum

	Public Enum NetVSDIO_PropIDs
		Unknown = 0
		''' <summary>
		''' Members are not listed in numeric order, so each property is identified by its
		''' value, not its position.
		''' </summary>
		SpeedSetpoint = 1382
		OutputFrequency = 1383
		MotorSpeed = 1384
		KilowattHours = 1385
		DriveCommand = 1391
		FaultCode = 1388
		ResetDriveFault = 1392
		BypassDrive = 1393
		DriveRunning = 1389
		ReferenceCommand = 1390
		ControlMode = 63226
	End Enum

End Module
#End Region
