''' <summary>
''' Holds one trunk's number, type, network number and name as plain get/set properties, and builds
''' a read-only display label from the number and the name.
''' </summary>
Public Class ClsTrunkInfo

    ''' <summary>
    ''' Kept as UInt16, so the trunk number ranges from 0 to 65535.
    ''' </summary>
    Dim m_TrunkNumber As UInt16
    Dim m_TrunkType As Integer
    Dim m_NetworkNumber As UInt16
    Dim m_TrunkName As String

    Public Property TrunkNumber As UInt16
        Set(ByVal value As UInt16)
            m_TrunkNumber = value
        End Set
        Get
            Return m_TrunkNumber
        End Get
    End Property

    Public Property TrunkType As Integer
        Set(ByVal value As Integer)
            m_TrunkType = value
        End Set
        Get
            Return m_TrunkType
        End Get
    End Property

    Public Property NetworkNumber As UInt16
        Set(ByVal value As UInt16)
            m_NetworkNumber = value
        End Set
        Get
            Return m_NetworkNumber
        End Get
    End Property

    Public Property TrunkName As String
        Set(ByVal value As String)
            m_TrunkName = value
        End Set
        Get
            Return m_TrunkName
        End Get
    End Property

    Public ReadOnly Property TrunkDisplayName As String
        Get
            ' Joins only the number and the name with a hyphen; for example, number 5 and name
            ' "Main" give "5-Main".
            Return m_TrunkNumber.ToString + "-" + m_TrunkName
        End Get
    End Property
End Class
