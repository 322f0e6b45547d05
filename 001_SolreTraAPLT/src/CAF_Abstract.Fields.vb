' Shared state of the CAF loader class: an en-US culture, the XML helper and namespace manager
' built while loading, and a set of port numbers to skip.
Imports DocumentFormat.OpenXml

Partial Public Class CAF_Abstract

#Region "local variables"

    Private ReadOnly culEnUS As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")
    Friend mobjXMLHndl As XMLHandling
    Private mxmlNSpcMgr As Xml.XmlNamespaceManager
    ' Ports list to be skipped
    Private ReadOnly mcolPort_SkipList As New HashSet(Of Integer)

#End Region ' local variables

End Class
