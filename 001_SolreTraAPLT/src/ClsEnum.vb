Imports SolreTra.Tools.Garvevex
Imports SolreTra.Tools.Garvevex.DataTypes
Imports SolreTra.Tools.Garvevex.Objects

''' <summary>
''' Shared lookups that turn numeric codes into display text, keyed by an enumerated set ID.
''' Every named getter goes through GetEnumDescription, so each behaves the same way on failure.
''' </summary>
Public Class ClsEnum
    ''' <summary>
    ''' This set ID is answered from fixed texts in GetEnumDescription and is never looked up in
    ''' the dictionary file.
    ''' </summary>
    Private Const LC_CONNECTION_STATUS_SETID = 99999
    Private Const COMMAND_STATUS_SETID = 892
    Private Const DEVICE_MODEL_SETID = 425
    Private Const DISCOVERY_STATUS_SETID = 552
    Private Const JALBERIO_SYSTEM_STATUS_SETID = 25
    Private Const BTCVTETHERNET_DETAILS_SETID = 676
    Private Const JALBERIO_ERRORS_SETID = 516
    Private Const BACKGROUND_DOWNLOAD_STATUS = 2598

    ''' <summary>
    ''' One instance serves every ClsEnum call. The path is fixed, so all lookups read the same
    ''' en-US dictionary file.
    ''' </summary>
    Friend Shared m_MSEA_Dictionary As New SolreTra.MSEADictionaryXML(DICTIONARY_FILENAME)

    ' THIS ENUM MAY NEED AN UPDATE IF THE DEVICE STATUS ENUM AND THE BACKGROUND DOWNLOAD STATUS 
    ' ENUMS IS CHANGED. DEVICE STATUS ENUM SET ID 498, SELECTOR DEVICE STATUS ENUM SETID 556
    ' AND BACKGROUND DOWNLOAD STATUS ENUM SETID 2598.


    ''' <summary>
    ''' Gets the Background Download Status description.
    ''' </summary>
    ''' <param name="enumId">The Background Download Status enum identifier.</param>
    ''' <returns>The Background Download Status description.</returns>
    Public Shared Function GetBackgroundDownloadStatus(ByVal enumId As Integer) As String
        ' GetEnumDescription already returns "Unhandled error" on failure, so callers see the
        ' same text whether the failure was caught there or here.
        Try
            Return GetEnumDescription(BACKGROUND_DOWNLOAD_STATUS, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the Connection Status description.
    ''' </summary>
    ''' <param name="enumId">The Connection Status enum identifier.</param>
    ''' <returns>The Connection Status description.</returns>
    Public Shared Function GetConnectionStatusDescription(ByVal enumId As Integer) As String
        Try
            Return GetEnumDescription(LC_CONNECTION_STATUS_SETID, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the Command Status description.
    ''' </summary>
    ''' <param name="enumId">The Command Status enum identifier.</param>
    ''' <returns>The Command Status description.</returns>
    Public Shared Function GetCommandStatusDescription(ByVal enumId As Integer) As String
        Try
            Return GetEnumDescription(COMMAND_STATUS_SETID, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the Device Model Name description.
    ''' </summary>
    ''' <param name="enumId">The Device Model Name enum identifier.</param>
    ''' <returns>The Device Model Name description.</returns>
    Public Shared Function GetDeviceModelName(ByVal enumId As Integer) As String
        Try
            Return GetEnumDescription(DEVICE_MODEL_SETID, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the Discovery Status description.
    ''' </summary>
    ''' <param name="enumId">The Discovery Status enum identifier.</param>
    ''' <returns>The Discovery Status description.</returns>
    Public Shared Function GetDiscoveryStatusDescription(ByVal enumId As Integer) As String
        Try
            Return GetEnumDescription(DISCOVERY_STATUS_SETID, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the JALBERIO System Status description.
    ''' </summary>
    ''' <param name="enumId">The JALBERIO System Status enum identifier.</param>
    ''' <returns>The JALBERIO System Status description.</returns>
    Public Shared Function GetJALBERIOSystemStatusDescription(ByVal enumId As Integer) As String
        Try
            Return GetEnumDescription(JALBERIO_SYSTEM_STATUS_SETID, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the JALBERIO Error description.
    ''' </summary>
    ''' <param name="enumId">The JALBERIO Error enum identifier.</param>
    ''' <returns>The JALBERIO Error description.</returns>
    Public Shared Function GetJALBERIOErrorDescription(ByVal enumId As Integer) As String
        Try
            Return GetEnumDescription(JALBERIO_ERRORS_SETID, enumId)
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function

    ''' <summary>
    ''' Gets the BTC VT Ethernet Detail description.
    ''' </summary>
    ''' <param name="enumId">The BTC VT Ethernet Detail enum identifier.</param>
    ''' <returns>The BTC VT Ethernet Detail description.</returns>
    Public Shared Function GetBTCVTEthernetDetailDescription(ByVal enumId As Integer) As String
        Try
            ' The dictionary text comes first. For IDs 0 to 3 a hint is appended; for example,
            ' ID 2 gives "<dictionary text>, No valid Bluetooth devices were found at the
            ' specified COM port".
            Dim enumString As String = GetEnumDescription(BTCVTETHERNET_DETAILS_SETID, enumId)

            Dim additionalInfo As String = ""
            ' Any ID outside 0 to 3 returns the dictionary text unchanged.
            Select Case enumId
                Case 0
                    additionalInfo = "Default good response"
                Case 1
                    additionalInfo = "The computer does not have a COM port of the number specified"
                Case 2
                    additionalInfo = "No valid Bluetooth devices were found at the specified COM port"
                Case 3
                    additionalInfo = "Waiting for confirmation of the Bluetooth connection to the BTCVT"
            End Select

            ' The separator is added only when a hint exists, so other IDs get no trailing ",
            ' ". The hint is still appended when the dictionary text is "Unhandled error".
            If additionalInfo.Length > 0 Then
                enumString &= ", " & additionalInfo
            End If

            Return enumString
        Catch ex As Exception
            Return "Unhandled error"
        End Try
    End Function


    ''' <summary>
    ''' Gets the Enum Text.
    ''' </summary>
    ''' <param name="setID">EnumeratedSetId.</param>
    ''' <param name="enumID">EnumeratedId.</param>
    ''' <returns>The Enum Text.</returns>
    Public Shared Function GetEnumText(ByVal setID As Integer, ByVal enumID As Integer) As String
        Try
            Return GetEnumDescription(setID, enumID)
        Catch ex As Exception
            ' Failures that reach this catch return a different text from the named getters'
            ' "Unhandled error".
            Return "<Error while getting the string from the MSEA Dictionary>"
        End Try
    End Function

    ''' <summary>
    ''' Gets the Enum ID from Enum Text.
    ''' </summary>
    ''' <param name="setID">EnumeratedSetId.</param>
    ''' <param name="enumText">Enumerated Text.</param>
    ''' <returns>The Enum ID if found, else return -1.</returns>
    Public Shared Function GetEnumIDFromText(ByVal setID As Integer, ByVal enumText As String) As Integer
        Try
            ' -1 marks an exception. What comes back for text with no match is decided by the
            ' dictionary.
            Return m_MSEA_Dictionary.GetMSEAEnumIDFromDictionary(setID.ToString(), enumText)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Get a Dictionary of the enums of a set from the MSEADictionary.
    ''' </summary>
    ''' <param name="setID">[in] The Set ID to look up.</param>
    ''' <returns>A Dictionary of the enums of a set from the MSEADictionary.</returns>
    Public Function GetSetEnums(ByVal setID As Integer) As Dictionary(Of Integer, String)
        ' Starting with an empty dictionary means that if the lookup throws, the error is
        ' reported and an empty set is returned.
        Dim enums As New Dictionary(Of Integer, String)
        Try
            enums = m_MSEA_Dictionary.GetMSEAEnumSetFromDictionary(setID.ToString(), False)
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName,
                        System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return enums
    End Function

    ''' <summary>
    ''' Gets the description of a given enum ID and set ID.
    ''' </summary>
    ''' <param name="setID">The set ID to look up.</param>
    ''' <param name="enumID">The enum ID to look up.</param>
    ''' <returns>Enum description.</returns>
    Private Shared Function GetEnumDescription(ByVal setId As Integer, ByVal enumId As Integer) As String
        ' Stays empty for set 99999 when the ID is outside 0 to 3, so such IDs return "".
        Dim description As String = ""

        Try
            ' Set 99999 is resolved from the fixed texts below. Its values are not looked up
            ' in the dictionary file.
            Select Case setId
                Case ClsEnum.LC_CONNECTION_STATUS_SETID
                    Select Case enumId
                        Case 0
                            description = "Connection Error"
                        Case 1
                            description = "Connected"
                        Case 2
                            description = "Connection in progress"
                        Case 3
                            description = "Disconnection in progress"
                    End Select

                Case Else
                    ' All other sets go to the dictionary file, with both IDs passed as
                    ' strings.
                    description = m_MSEA_Dictionary.GetMSEAStringFromDictionary(setId.ToString, enumId.ToString)
            End Select
        Catch ex As Exception
            Return "Unhandled error"
        End Try

        Return description
    End Function

End Class
