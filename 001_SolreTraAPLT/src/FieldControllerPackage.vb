Imports System.Xml

''' <summary>
''' Holds the specific data from a NCE FieldControllerPackage.
''' </summary>
Public Class FieldControllerPackage

    ''' <summary>
    ''' The type of network the network engine is connected to.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TrunkCommunicationType As TrunkType

    ''' <summary>
    ''' 2 parameters:
    ''' Below 128 reserved for FX internal functionality
    ''' Above 127 reserved for resonsibility of each profile
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TransferType As TransferType

    ''' <summary>
    ''' Capability of this package to be disabled via hardware switches
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HardwareDisableCapability As Boolean

    ''' <summary>
    ''' Collection of licenses
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Licenses As New Generic.List(Of String)

    ''' <summary>
    ''' Converts the string, produced from TLXML, into a FieldControllerPackage
    ''' and returns that FieldControllerPackage
    ''' </summary>
    ''' <param name="msg">FieldControllerPackage formatted for TL XML string from a message response</param>
    Public Sub New(ByVal msg As String)

        ' Fills the package from one TL XML message. Malformed XML or an out-of-range number
        ' throws out of the constructor, because nothing here catches it.
        Dim msgDoc As New XmlDocument
        ' Clearing the resolver stops the load from fetching external DTDs or entities.
        msgDoc.XmlResolver = Nothing
        msgDoc.LoadXml(msg)

        ' The message must start with its root element, because an XML declaration would
        ' become FirstChild. The children of the root's first child are the Hardware and
        ' Licenses sections.
        For Each headerElement As XmlNode In msgDoc.FirstChild.FirstChild.ChildNodes
            If headerElement.Name = "Hardware" Then

                For Each hardwareHeaderElement As XmlNode In headerElement.ChildNodes
                    If hardwareHeaderElement.Name = "FieldController" Then

                        For Each fieldControllerElement As XmlNode In hardwareHeaderElement.ChildNodes
                            Dim selectorElementNode As String = fieldControllerElement.Name
                            Select Case selectorElementNode
                                Case "FCBusCommunicationIdentifier"
                                    Dim trunkTypeValue As Integer
                                    If Not String.IsNullOrEmpty(fieldControllerElement.InnerText) Then
                                        ' Empty text maps to 0. Text outside 0 to 65535 makes
                                        ' UInt16.Parse throw.
                                        trunkTypeValue = UInt16.Parse(fieldControllerElement.InnerText)
                                    Else
                                        trunkTypeValue = 0
                                    End If
                                    Me.TrunkCommunicationType = CType(trunkTypeValue, TrunkType)

                                Case "TransferToDeviceType"
                                    Dim TransferToDevice As Integer
                                    If Not String.IsNullOrEmpty(fieldControllerElement.InnerText) Then
                                        ' Values above 255 overflow in CByte, so
                                        ' TransferToDeviceType must fit in a byte.
                                        TransferToDevice = CByte(UInt16.Parse(fieldControllerElement.InnerText))
                                    Else
                                        TransferToDevice = 0
                                    End If
                                    Me.TransferType = CType(CByte(TransferToDevice), TransferType)

                                ' Only the exact text "1" sets this, so "true" or "0" leave it
                                ' False.
                                Case "HardwareDisableCapability"
                                    ' Since this is a Boolean instead of a Numeric Literal
                                    ' Then it is inherently a Bln.
                                    Me.HardwareDisableCapability = (Not String.IsNullOrEmpty(fieldControllerElement.InnerText) _
                                        AndAlso fieldControllerElement.InnerText = "1")
                                Case Else
                                    ' Bad Tag format from TLXML.
                                    Continue For
                            End Select
                        Next

                    End If
                Next

            ElseIf headerElement.Name = "Licenses" Then
                ' Each child's text is added in document order. Empty and duplicate entries
                ' are kept.
                For Each licensesElement As XmlNode In headerElement.ChildNodes
                    Dim license As String = licensesElement.InnerText
                    Me.Licenses.Add(license)
                Next
            End If
        Next

    End Sub
End Class
