' Reads a connection status reply into fields shown in a property grid. ParseXML first checks for
' an error element through IsError. On an error it stores the code and reads nothing else.
' Otherwise it takes values by position from the list elements of the first parameter, then looks
' up text descriptions for the status and detail codes. Clear sets every field back to zero or
' empty.
Imports System.Xml
Imports System.ComponentModel
Imports System.Reflection

Public Class ClsConnectionStatus
    Dim m_ConnectionStatusCode As Integer = 0
    ''' <summary>
    ''' The numbered DisplayName prefixes keep the properties in this order when the grid sorts
    ''' names alphabetically. This property and the status description are the only ones marked
    ''' editable there.
    ''' </summary>
    <Browsable(True), [ReadOnly](False), Category("Connection Status Info"), DisplayName("01: Connection Status Code"), Description("Connection Status Code")> _
    Public Property ConnectionStatusCode() As Integer
        Get
            Return m_ConnectionStatusCode
        End Get
        Set(ByVal Value As Integer)
            m_ConnectionStatusCode = Value
        End Set
    End Property

    Dim m_BTCVTEthernetDetail As Integer = 0
    <Browsable(True), [ReadOnly](True), Category("Connection Status Info"), DisplayName("02: BTCVT/Ethernet Detail"), Description("BTCVT/Ethernet Detail")> _
    Public ReadOnly Property BTCVTEthernetDetail() As Integer
        Get
            Return m_BTCVTEthernetDetail
        End Get
    End Property

    Dim m_TrunkType As Integer = 0
    <Browsable(True), [ReadOnly](True), Category("Connection Status Info"), DisplayName("03: Trunk Type"), Description("Trunk Type")> _
    Public ReadOnly Property TrunkType() As Integer
        Get
            Return m_TrunkType
        End Get
    End Property

    Dim m_NetworkNumber As ULong = 0UL
    <Browsable(True), [ReadOnly](True), Category("Connection Status Info"), DisplayName("04: Network Number"), Description("Network Number")> _
    Public ReadOnly Property NetworkNumber() As ULong
        Get
            Return m_NetworkNumber
        End Get
    End Property

    Dim m_MacAddress As ULong = 0UL
    <Browsable(True), [ReadOnly](True), Category("Connection Status Info"), DisplayName("05: Mac Address"), Description("Mac Address")> _
    Public ReadOnly Property MacAddress() As ULong
        Get
            Return m_MacAddress
        End Get
    End Property

    Dim m_ConnectionStatusDescription As String = ""
    <Browsable(True), [ReadOnly](False), Category("Connection Status Info"), DisplayName("06: Connection Status Description"), Description("Connection Status Description")> _
    Public Property ConnectionStatusDescription() As String
        Get
            Return m_ConnectionStatusDescription
        End Get
        Set(ByVal Value As String)
            m_ConnectionStatusDescription = Value
        End Set
    End Property

    Dim m_BTCVTEthernetDetailDescription As String = ""
    <Browsable(True), [ReadOnly](True), Category("Connection Status Info"), DisplayName("07: BTCVT/Ethernet Detail Description"), Description("BTCVT/Ethernet Detail Description")> _
    Public ReadOnly Property BTCVTEthernetDetailDescription() As String
        Get
            Return m_BTCVTEthernetDetailDescription
        End Get
    End Property

    ''' <summary>
    ''' Set only by IsError and reset only by Clear, so a later successful parse leaves an earlier
    ''' error code in place.
    ''' </summary>
    Dim m_ErrorCode As Integer
    <Browsable(True), [ReadOnly](True), Category("Connection Status Info"), DisplayName("08: Error Code"), Description("Error Code")> _
Public ReadOnly Property ErrorCode() As Integer
        Get
            Return m_ErrorCode
        End Get
    End Property

    Sub New()
    End Sub

    ''' <summary>
    ''' Fields the reply does not reach keep their earlier values; call Clear first to start from
    ''' zeros.
    ''' </summary>
    Public Sub ParseXML(ByVal XML_string As String)
        Try

            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(XML_string)

            If Not IsError(doc) Then
                ' parameter[1] is the first parameter element, since XPath positions start at 1.
                Dim nodes As XmlNodeList = doc.SelectNodes("/Response/command/parameters/parameter[1]/data/list/listElement")
                Dim n As Integer = 0
                For Each node As XmlNode In nodes
                    n += 1
                    ' Position decides meaning: 1 is the status code, 2 the BTCVT/Ethernet detail,
                    ' 3 the trunk type, 4 the network number and 5 the MAC address. A sixth or
                    ' later element is ignored. A reply with three elements leaves the network
                    ' number and MAC address unchanged.
                    Select Case n

                        Case 1
                            m_ConnectionStatusCode = ClsUtility.GetListElementValueEnum(node)

                        Case 2
                            m_BTCVTEthernetDetail = ClsUtility.GetListElementValueEnum(node)

                        Case 3
                            m_TrunkType = ClsUtility.GetListElementValueEnum(node)

                        Case 4
                            m_NetworkNumber = ClsUtility.GetListElementValueULong(node)

                        Case 5
                            m_MacAddress = ClsUtility.GetListElementValueULong(node)

                    End Select
                Next

                ' Descriptions are looked up after the loop from whatever codes are current,
                ' including codes kept from an earlier parse when the list was short.
                m_ConnectionStatusDescription = ClsEnum.GetConnectionStatusDescription(m_ConnectionStatusCode)
                m_BTCVTEthernetDetailDescription = ClsEnum.GetBTCVTEthernetDetailDescription(m_BTCVTEthernetDetail)
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Public Sub Clear()
        Try
            m_ConnectionStatusCode = 0
            m_BTCVTEthernetDetail = 0
            m_TrunkType = 0
            m_NetworkNumber = 0UL
            m_MacAddress = 0UL
            m_ConnectionStatusDescription = ""
            m_BTCVTEthernetDetailDescription = ""
            m_ErrorCode = 0
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when an error element exists and its code attribute was read. If that
    ''' element has no code attribute, reading Value throws and the Catch returns False. ParseXML
    ''' then reads the list as if no error had come.
    ''' </summary>
    Private Function IsError(ByRef doc As XmlDocument) As Boolean
        Dim isErr2Ret As Boolean = False
        Try
            If doc IsNot Nothing Then
                Dim errorNode As XmlNode = doc.SelectSingleNode("/Response/command/error")
                If errorNode IsNot Nothing Then
                    m_ErrorCode = GetInt(errorNode.Attributes("code").Value, 0, 0)
                    isErr2Ret = True
                End If
            End If
        Catch ex As Exception
            isErr2Ret = False
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return isErr2Ret
    End Function
End Class
