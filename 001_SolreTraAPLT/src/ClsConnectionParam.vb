''' <summary>
''' Holds four connection settings as read/write properties, each stored in a private field with a
''' default and set without checks.
''' </summary>
Public Class ClsConnectionParam

    Private m_IPAddress As String = "0.0.0.0"
    Public Property IPAddress() As String
        Get
            Return m_IPAddress
        End Get
        Set(ByVal Value As String)
            m_IPAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' UShort limits the port to 0 through 65535; it reads 0 until set.
    ''' </summary>
    Private m_UDPPort As UShort = 0US
    Public Property UDPPort() As UShort
        Get
            Return m_UDPPort
        End Get
        Set(ByVal Value As UShort)
            m_UDPPort = Value
        End Set
    End Property

    Private m_NetworkNumber As UShort = 0US
    Public Property NetworkNumber() As UShort
        Get
            Return m_NetworkNumber
        End Get
        Set(ByVal Value As UShort)
            m_NetworkNumber = Value
        End Set
    End Property

    Private m_InterfaceAddress As String = "0.0.0.0"
    Public Property InterfaceAddress() As String
        Get
            Return m_InterfaceAddress
        End Get
        Set(ByVal Value As String)
            m_InterfaceAddress = Value
        End Set
    End Property

End Class
