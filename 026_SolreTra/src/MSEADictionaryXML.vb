Option Strict On

Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports System.Data
Imports System.IO

''' <summary>
''' Wraps one loaded dictionary document and two lookup caches built from it. Any change to
''' xmlDictionary must be followed by InitializeDataTables, or cached strings go stale.
''' </summary>
Public Class MSEADictionaryXML

#Region "Class Variables"

    Private xmlDictionary As XmlDocument
    Private xmlCustomDictionary As XmlDocument
    'The variable below keeps track of the file that the xmlDictionary variable is filed from. 
    'It is used to reload the xmlDictionary in the event that changes are made.
    'ONLY class variables exists in this module that clients should get/set.
    Private strDefaultDictionary As String
    ''' <summary>
    ''' Set only by AddCustomEnumerations and cleared by Reload.
    ''' </summary>
    Private boolIsCustomized As Boolean

    'Data tables used to hold values once they are calculated. Internal use only (class module).
    Private dtEnumStringCache As DataTable
    'This table will hold the enum string lookups: the key is the set and enum idvar
    Private dtEnumSetCache As DataTable
    'This table will hold enum set lookups: the key is the set id

#End Region

    'ONLY class variables exists in this module that clients should get/set.
#Region "Public Methods - Properties"

    'public methods for get and set the private variables
    Public ReadOnly Property IsCustomized As Boolean
        Get
            Return boolIsCustomized
        End Get
    End Property

    Public ReadOnly Property CustomDictionary As XmlDocument
        Get
            Return xmlCustomDictionary
        End Get
    End Property

    Public ReadOnly Property Dictionary As XmlDocument
        Get
            Return xmlDictionary
        End Get
    End Property

    ''' <summary>
    ''' Reads the first &lt;dictionary&gt; element. A missing element or attribute throws
    ''' NullReferenceException, which is not caught.
    ''' </summary>
    Public ReadOnly Property Version As String
        Get
            Dim xmlDicElem As XmlElement
            Dim xmlDicElemList As XmlNodeList = xmlDictionary.GetElementsByTagName("dictionary")
            xmlDicElem = DirectCast(xmlDicElemList.Item(0), XmlElement)

            Dim strReturnString As String

            strReturnString = xmlDicElem.Attributes("version").Value.ToString()

            Return strReturnString
        End Get
    End Property

    ''' <summary>
    ''' Follows the same rule as Version, for the "language" attribute.
    ''' </summary>
    Public ReadOnly Property Language As String
        Get
            Dim xmlDicElem As XmlElement
            Dim xmlDicElemList As XmlNodeList = xmlDictionary.GetElementsByTagName("dictionary")
            xmlDicElem = DirectCast(xmlDicElemList.Item(0), XmlElement)

            Dim strReturnString As String

            strReturnString = xmlDicElem.Attributes("language").Value.ToString()

            Return strReturnString
        End Get
    End Property

#End Region

#Region "Public Methods - Create and Reload"

    ''' <summary>
    ''' strDictionary must name a loadable XML file, and it is kept for Reload. If Load throws,
    ''' no instance is created.
    ''' </summary>
    Public Sub New(Optional strDictionary As String = "")
        xmlDictionary = New XmlDocument
        strDefaultDictionary = strDictionary
        xmlDictionary.Load(strDefaultDictionary)

        xmlCustomDictionary = New XmlDocument
        InitializeDataTables()
        xmlCustomDictionary = Nothing

        'Set the customization flag to false as there is no custom set yet
        boolIsCustomized = False
    End Sub

#End Region

#Region "Public Methods - Get MSEA Strings, Enums or Sets from the Dictionary XML"

    'Returns the MSEA Value for a given Enumeration String, if the string isn't found, returns -1
    Public Function GetMSEAEnumIDFromDictionaryXML(ByVal strEnumerationSet As String, ByVal strEnumerationString As String) As Integer
        Try
            Dim boolFound As Boolean
            Dim intEnumID As Integer
            Dim strTempStrings() As String = {}
            Dim strTempEnumIDs() As String = {}
            Dim I As Integer

            'Get the orignal enumeration from the dictionary
            Call GetMSEAEnumSetFromDictionary(strEnumerationSet, strTempStrings, strTempEnumIDs, False)

            'Parse through the set pulled from the dictionary to find the string
            boolFound = False
            For I = 0 To UBound(strTempStrings)
                ' This match ignores case, unlike the XPath lookups. It compares against the
                ' display string, so a versioned entry must be passed as, for example,
                ' "Occupied (v2)".
                If (UCase(strEnumerationString) = UCase(strTempStrings(I))) Then
                    boolFound = True
                    intEnumID = CInt(strTempEnumIDs(I))
                    Exit For
                End If
            Next

            'Set the return value
            If boolFound = False Then
                intEnumID = -1
            End If

            Return intEnumID

        Catch ex As Exception
            Dim strFunctionName As String
            strFunctionName = System.Reflection.MethodBase.GetCurrentMethod().Name

            Return -1
        End Try
    End Function

    'Returns an Enumeration set from the DictionaryXML given the MSEA Set ID
    Public Function GetMSEAEnumSetFromDictionaryXML(ByVal strEnumerationSet As String, ByRef strEnumStrings() As String, ByRef strEnumID() As String) As Boolean
        ' Only the first set with that id is read. An existing set with no enums returns True
        ' with both arrays Nothing, and a missing set returns False with both arrays Nothing.
        ' Ids are compared as strings, so "07" does not find set "7". A child without "id" or
        ' "string" throws, and the result is False.
        Try
            Dim strXpath As String
            Dim xmlSetList As XmlNodeList
            Dim xmlEnum As XmlNode
            Dim I As Integer
            Dim strDisplayString As String
            Dim strValue As String

            ' Initialize the string and enum ID arrays to null prior to returning them
            strEnumStrings = Nothing
            strEnumID = Nothing

            'Get the xmlnodelist for the set in question
            strXpath = "/dictionary/set[@id='" & strEnumerationSet & "']"
            xmlSetList = xmlDictionary.SelectNodes(strXpath)

            'If strings were found, add them to our string array so we can return it
            If (xmlSetList.Count > 0) Then
                If (xmlSetList(0).ChildNodes.Count > 0) Then

                    'Resize the return arrays
                    ReDim strEnumID(0 To xmlSetList(0).ChildNodes.Count - 1)
                    ReDim strEnumStrings(0 To xmlSetList(0).ChildNodes.Count - 1)

                    ' For each of the child nodes, check the attributes. Everything must have a string but not everything will have a version number
                    ' so we need to check for that first.
                    ' For the string, if the version number exists, then it is appended in parentheses. 
                    ' If there is no version number, then we just return the string without anything additional
                    I = 0
                    For Each xmlEnum In xmlSetList(0).ChildNodes

                        strValue = xmlEnum.Attributes("id").Value.ToString
                        strDisplayString = xmlEnum.Attributes("string").Value.ToString
                        Dim strEnumVersion As String
                        ' An empty version attribute counts as absent. Example: string
                        ' "Occupied" with version "2" gives "Occupied (v2)".
                        If Not xmlEnum.Attributes("version") Is Nothing Then
                            strEnumVersion = xmlEnum.Attributes("version").Value
                        Else
                            strEnumVersion = ""
                        End If

                        If Not (strEnumVersion = "") Then
                            strDisplayString += " (v" & strEnumVersion & ")"
                        End If

                        strEnumID(I) = strValue
                        strEnumStrings(I) = strDisplayString
                        I += 1
                    Next
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Return False
        End Try
    End Function

    'Returns the dictionary string for a given MSEA Value, if the ocx cannot find the value returns an the error string
    Public Function GetMSEAStringFromDictionaryXML(ByVal strEnumerationSet As String, ByVal strEnumerationID As String) As String

        Try
            Dim strSearchString As String
            Dim strReturnString As String = ""
            Dim xmlEnumList As XmlNodeList
            Dim strEnumVersion As String

            ' "<DEFAULT>" is passed through unchanged, without a lookup.
            If (strEnumerationID <> "<DEFAULT>") Then
                strSearchString = "/dictionary/set[@id='" & strEnumerationSet & "']/enum[@id='" & strEnumerationID & "']"
                xmlEnumList = xmlDictionary.SelectNodes(strSearchString)
                If (xmlEnumList.Count > 0) Then
                    strReturnString = xmlEnumList(0).Attributes("string").Value

                    'This block strips off the version number, does the lookup for the appropriate string, and
                    'appends the version number to the string if there is one.
                    If Not (xmlEnumList(0).Attributes("version") Is Nothing) Then
                        strEnumVersion = xmlEnumList(0).Attributes("version").Value
                    Else
                        strEnumVersion = ""
                    End If

                    If Not (strEnumVersion = "") Then
                        strReturnString += " (v" & strEnumVersion & ")"
                    End If

                Else
                    strReturnString = "NOTFOUND"
                End If

                ' An entry whose stored string is literally "NOTFOUND" is reported the same
                ' way as a missing one.
                If (strReturnString = "NOTFOUND") Then
                    strReturnString = "SetID=" & strEnumerationSet & " / EnumID=" & strEnumerationID
                End If
            Else
                strReturnString = "<DEFAULT>"
            End If

            Return strReturnString

        Catch ex As Exception

            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            ' This is also reached for a matching node that has no "string" attribute.
            Return "ERROR"
        End Try
    End Function

#End Region

#Region "Public Methods - Get values from the Data Table or Fall Back to the Original Dictionary XML"

    Public Function GetMSEAStringFromDictionary(ByVal strEnumerationSet As String, ByVal strEnumerationID As String) As String
        Try
            Dim intSetID As Integer
            Dim intEnumID As Integer

            ' Non-numeric ids such as "<DEFAULT>" make CInt throw. The catch then answers
            ' straight from the XML without caching.
            intSetID = CInt(strEnumerationSet)
            intEnumID = CInt(strEnumerationID)

            'Build a reference to the primary key
            Dim objKeys(1) As Object
            objKeys(0) = intSetID
            objKeys(1) = intEnumID

            'try to find the row that is referenced by the primary key
            Dim row As DataRow = dtEnumStringCache.Rows.Find(objKeys)

            If Not row Is Nothing Then
                Return row("EnumString").ToString
            Else

                'If we get here we did not find it, so we need to call the legacy function and populate our data table for next time
                GetMSEAStringFromDictionary = GetMSEAStringFromDictionaryXML(strEnumerationSet, strEnumerationID)

                'Add the new row to our data table
                Dim newRow = dtEnumStringCache.NewRow()
                newRow("SetID") = intSetID
                newRow("EnumID") = intEnumID
                newRow("EnumString") = GetMSEAStringFromDictionary
                ' This cannot collide with an existing key, because Find just missed for the
                ' same pair.
                dtEnumStringCache.Rows.Add(newRow)
            End If

        Catch ex As Exception
            'If we get here we did not find it, so we need to call the legacy function and populate our data table for next time
            Return GetMSEAStringFromDictionaryXML(strEnumerationSet, strEnumerationID)

        End Try
    End Function

    Public Function GetMSEAEnumIDFromDictionary(ByVal strEnumerationSet As String, ByVal strEnumerationString As String) As Integer
        Try
            Dim intSetID As Integer
            Dim strEnumString As String

            intSetID = CInt(strEnumerationSet)
            strEnumString = strEnumerationString

            'try to find the row that is referenced by the primary key
            Dim rows() As DataRow = dtEnumSetCache.Select("SetID = '" & strEnumerationSet & "' AND EnumString = '" & Replace(strEnumerationString, "'", "''") & "'")
            If rows.Count > 0 Then
                Dim row As DataRow = rows(0)
                Return CInt(row("EnumID").ToString)
            Else
                'If we get here we did not find it, so call the legacy function and repopulate the set for next time
                Return GetMSEAEnumIDFromDictionaryXML(strEnumerationSet, strEnumerationString)
            End If
        Catch ex As Exception
            'If we get here we did not find it, so call the legacy function and repopulate the set for next time
            Return GetMSEAEnumIDFromDictionaryXML(strEnumerationSet, strEnumerationString)
        End Try
    End Function

    ''' <summary>
    ''' Returns True on every path, the catch included, so callers must check the arrays
    ''' instead. Unsorted results come in numeric EnumID order because the column is Integer:
    ''' ids 2 and 10 give 2, 10 rather than "10", "2". Sorted results are ordered by display
    ''' string, suffix included.
    ''' </summary>
    Public Function GetMSEAEnumSetFromDictionary(ByVal strEnumerationSet As String, ByRef strEnumStrings() As String, ByRef strEnumID() As String, ByVal boolSorted As Boolean) As Boolean

        Try
            Dim intSetID As Integer
            Dim objKeys(0) As Object
            Dim rows() As DataRow
            Dim I As Integer

            intSetID = CInt(strEnumerationSet)

            ' Build a reference to the primary key
            objKeys(0) = intSetID

            ' Try to find all rows that reference this set
            rows = dtEnumSetCache.Select("SetID = '" & strEnumerationSet & "'")

            ' If we didn't find them let's build the data table for next time...
            If rows.Count <= 0 Then

                'If we get here we did not find it, so we need to call the legacy function and populate our data table for next time
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strEnumStrings, strEnumID)

                ' Add the rows to the table
                For I = 0 To UBound(strEnumStrings)
                    Dim row As DataRow = dtEnumSetCache.NewRow()
                    row("SetID") = CInt(strEnumerationSet)
                    ' EnumID goes into an Integer column, so a non-numeric id throws here and
                    ' the catch answers from the XML uncached. A repeated enum id within one
                    ' set also throws, because (SetID, EnumID) is the key.
                    row("EnumID") = strEnumID(I)
                    row("EnumString") = strEnumStrings(I)
                    dtEnumSetCache.Rows.Add(row)
                Next
            End If

            'Get the rows again, properly sorted this time, so we can return the info
            If boolSorted Then
                rows = dtEnumSetCache.Select("SetID = '" & strEnumerationSet & "'", "EnumString ASC")
            Else
                rows = dtEnumSetCache.Select("SetID = '" & strEnumerationSet & "'", "EnumID ASC")
            End If

            'Make sure we found the rows!
            If rows.Count > 0 Then

                ReDim strEnumStrings(0 To UBound(rows))
                ReDim strEnumID(0 To UBound(rows))

                For I = 0 To UBound(strEnumStrings)
                    Dim row As DataRow = rows(I)
                    strEnumStrings(I) = row("EnumString").ToString
                    strEnumID(I) = row("EnumID").ToString
                Next

            ElseIf boolSorted Then
                Dim strTempSourceStringArray(0) As String
                Dim strTempEnumIDArray(0) As String
                'Get the orignal enumeration from the dictionary
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strTempSourceStringArray, strTempEnumIDArray)
                'Sort the enumeration set
                Call SortArrays(strTempSourceStringArray, strEnumStrings, strTempEnumIDArray, strEnumID)
            Else
                'If we get here we did not find it, so we need to call the legacy function and populate our data table for next time
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strEnumStrings, strEnumID)
            End If

            Return True

        Catch ex As Exception

            If boolSorted Then
                Dim strTempSourceStringArray(0) As String
                Dim strTempEnumIDArray(0) As String
                'Get the orignal enumeration from the dictionary
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strTempSourceStringArray, strTempEnumIDArray)
                'Sort the enumeration set
                Call SortArrays(strTempSourceStringArray, strEnumStrings, strTempEnumIDArray, strEnumID)
            Else
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strEnumStrings, strEnumID)
            End If

            Return True

        End Try
    End Function

    ''' <summary>
    ''' Pairs strings with ids by index and orders both by string. The destination arrays are
    ''' sized before loading. If a row fails (a repeated EnumID, which is the primary key, or a
    ''' non-numeric id), the catch leaves the remaining slots Nothing. A Nothing source makes
    ''' UBound throw before the ReDim, which leaves the destination arrays as they were passed.
    ''' </summary>
    Public Sub SortArrays(ByVal strSourceStringArray() As String, ByRef strDestStringArray() As String, ByVal strSourceEnumIDArray() As String, ByRef strDestEnumIDArray() As String)

        Try

            ReDim strDestStringArray(0 To UBound(strSourceStringArray))
            ReDim strDestEnumIDArray(0 To UBound(strSourceEnumIDArray))

            Dim I As Integer
            Dim dtSortedStringsAndIDs As New DataTable
            Dim dc(0) As DataColumn
            dtSortedStringsAndIDs.Columns.Add("EnumID", GetType(Integer))
            dtSortedStringsAndIDs.Columns.Add("EnumString", GetType(String))

            ' Make the enum column (0) the rows primary key so we can easily get either alpha or numeric order
            dc(0) = dtSortedStringsAndIDs.Columns("EnumID")
            dtSortedStringsAndIDs.PrimaryKey = dc

            'Load the source strings and enum IDs into the table
            For I = 0 To UBound(strSourceStringArray)
                Dim row As DataRow = dtSortedStringsAndIDs.NewRow
                row("EnumID") = strSourceEnumIDArray(I)
                row("EnumString") = strSourceStringArray(I)
                dtSortedStringsAndIDs.Rows.Add(row)
            Next

            Dim dtEnumsSortedByString As DataTable
            ' An empty table is used as is, and the loop below then writes nothing.
            If dtSortedStringsAndIDs.Rows.Count > 0 Then
                Dim dvTemp As DataView = New DataView(dtSortedStringsAndIDs)
                dvTemp.Sort = "EnumString Asc"
                dtEnumsSortedByString = dvTemp.ToTable
            Else
                dtEnumsSortedByString = dtSortedStringsAndIDs
            End If

            I = 0
            For Each objItem As DataRow In dtEnumsSortedByString.Rows

                strDestStringArray(I) = objItem("EnumString").ToString
                strDestEnumIDArray(I) = objItem("EnumID").ToString
                I += 1
            Next

        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        End Try

    End Sub

    ''' <summary>
    ''' Builds an id-to-string map. Repeated enum ids are skipped by the inner Try, so the first
    ''' occurrence wins. A missing set, or one with no enums, leaves the arrays Nothing on either
    ''' path, UBound throws, and Nothing is returned.
    ''' </summary>
    Public Function GetMSEAEnumSetFromDictionary(ByVal strEnumerationSet As String, ByVal boolSorted As Boolean) As Dictionary(Of Integer, String)

        Try
            Dim myEnumSet As New Dictionary(Of Integer, String)
            Dim strEnumSortedStrings() As String = Nothing
            Dim strEnumSortedIDs() As String = Nothing
            Dim intTempVar As Integer
            Dim I As Integer

            'Pull the set from the dictionary, sort it as appropriate
            If boolSorted Then
                Dim strTempSourceStringArray(0) As String
                Dim strTempEnumIDArray(0) As String
                'Get the orignal enumeration from the dictionary
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strTempSourceStringArray, strTempEnumIDArray)
                'Sort the enumeration set
                Call SortArrays(strTempSourceStringArray, strEnumSortedStrings, strTempEnumIDArray, strEnumSortedIDs)
            Else
                'Get the orignal enumeration from the dictionary
                Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strEnumSortedStrings, strEnumSortedIDs)
            End If

            If UBound(strEnumSortedIDs) >= 0 Then
                For I = 0 To UBound(strEnumSortedIDs)
                    ' A non-numeric id throws here and falls to the outer catch, which returns
                    ' Nothing for the whole set.
                    intTempVar = CInt(strEnumSortedIDs(I))
                    Try
                        myEnumSet.Add(intTempVar, strEnumSortedStrings(I))
                    Catch ex As Exception
                    End Try
                Next 'Go to next item in array

            Else
                'if the array doesn't have anything in it, then empty the collection
                myEnumSet = Nothing
            End If

            Return myEnumSet

        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rows keep the order of the XML. EnumID is the primary key, so a repeated id makes
    ''' Rows.Add throw and Nothing is returned.
    ''' </summary>
    Public Function GetMSEAEnumSetFromDictionary(ByVal strEnumerationSet As String) As DataTable
        Try
            Dim myEnumSortedSet As New DataTable
            Dim dc(0) As DataColumn
            myEnumSortedSet.Columns.Add("EnumID", GetType(Integer))
            myEnumSortedSet.Columns.Add("EnumString", GetType(String))

            ' Make the enum column (0) the rows primary key so we can easily get either alpha or numeric order
            dc(0) = myEnumSortedSet.Columns("EnumID")
            myEnumSortedSet.PrimaryKey = dc

            Dim strEnumStrings(0) As String
            Dim strEnumID(0) As String
            Dim I As Integer
            Dim intEnumID As Integer
            Dim row As DataRow

            'Get the orignal enumeration from the dictionary
            Call GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strEnumStrings, strEnumID)

            If UBound(strEnumID) >= 0 Then
                For I = 0 To UBound(strEnumID)
                    ' A non-numeric id fails here before its row is built, and the whole
                    ' method returns Nothing.
                    intEnumID = CInt(strEnumID(I))
                    row = myEnumSortedSet.NewRow()
                    row("EnumID") = strEnumID(I)
                    row("EnumString") = strEnumStrings(I)
                    myEnumSortedSet.Rows.Add(row)
                Next 'Go to next item in array
            Else
                'if the array doesn't have anything in it, then empty the collection
                myEnumSortedSet = Nothing
            End If

            Return myEnumSortedSet

        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Return Nothing
        End Try
    End Function

#End Region

#Region "Public Methods - Set MSEA Strings or Enums to the Dictionary XML"

    ''' <summary>
    ''' Only the first matching enum's "string" attribute is changed. Any "version" attribute is
    ''' kept, so the display form still carries the " (vN)" suffix. The lookup caches are not
    ''' touched, so strings already cached for this pair stay until InitializeDataTables runs.
    ''' </summary>
    Public Function SetMSEAStringToDictionary(ByVal strEnumerationSet As String, ByVal strEnumerationID As String, ByVal strEnumerationValue As String) As Boolean

        'Sets the enumeration string for a enumerationset/enumerationID pair

        Try
            Dim strSearchString As String
            Dim xmlEnumList As XmlNodeList
            Dim boolSetCompleted As Boolean

            boolSetCompleted = False

            'First search to see if there already is an entry for that enumeration set
            strSearchString = "/dictionary/set[@id='" & strEnumerationSet & "']/enum[@id='" & strEnumerationID & "']"
            xmlEnumList = xmlDictionary.SelectNodes(strSearchString)

            'If the enumeration set already exists, add/change the string in the dictionary and exit
            If xmlEnumList.Count() > 0 Then
                xmlEnumList(0).Attributes("string").Value = strEnumerationValue
                boolSetCompleted = True
            Else

                ' Check whether the enumeration set already exists in the dictionary
                Dim strDummy1() As String = Nothing
                Dim strDummy2() As String = Nothing
                Dim boolTemp As Boolean
                ' This returns True for a set that exists even when it has no enums, so an
                ' empty set is extended rather than duplicated.
                boolTemp = GetMSEAEnumSetFromDictionaryXML(strEnumerationSet, strDummy1, strDummy2)

                If boolTemp = True Then
                    'This means that an enumeration set already exists, so we just add it to the set
                    strSearchString = "/dictionary/set[@id='" & strEnumerationSet & "']"
                    xmlEnumList = xmlDictionary.SelectNodes(strSearchString)

                    If xmlEnumList.Count > 0 Then
                        Dim xmlTempElem As XmlElement = DirectCast(xmlEnumList(0), XmlElement)
                        Dim xmlReturnElement As XmlElement = xmlDictionary.CreateElement("enum")
                        Call AddAttribute(xmlDictionary, xmlReturnElement, "id", strEnumerationID)
                        Call AddAttribute(xmlDictionary, xmlReturnElement, "string", strEnumerationValue)
                        xmlTempElem.AppendChild(xmlReturnElement)
                        boolSetCompleted = True
                    End If
                Else
                    'This means that enumeration set doesn't yet exist, so we must add the set and the enumeration
                    Dim xmlSetElement As XmlElement
                    Dim xmlReturnElement As XmlElement
                    Dim xmlDicElemList As XmlNodeList = xmlDictionary.GetElementsByTagName("dictionary")
                    Dim xmlDicElem As XmlElement

                    ' A new set goes at the end of the first <dictionary> element. New enums
                    ' carry no version attribute.
                    xmlDicElem = DirectCast(xmlDicElemList.Item(0), XmlElement)

                    xmlSetElement = xmlDictionary.CreateElement("set")

                    Call AddAttribute(xmlDictionary, xmlSetElement, "id", strEnumerationSet)

                    xmlDicElem.AppendChild(xmlSetElement)

                    xmlReturnElement = xmlDictionary.CreateElement("enum")

                    Call AddAttribute(xmlDictionary, xmlReturnElement, "id", strEnumerationID)
                    Call AddAttribute(xmlDictionary, xmlReturnElement, "string", strEnumerationValue)

                    xmlSetElement.AppendChild(xmlReturnElement)

                    boolSetCompleted = True
                End If

            End If

            Return boolSetCompleted

        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Return False
        End Try
    End Function

#End Region

#Region "Public Methods - Adding to the Dictionary XML in Some Way - Adding Custom Enumsets or Attributes"

    ''' <summary>
    ''' The new document replaces the old one before Load, so if Load throws, the class is left
    ''' with an empty document. All custom merges are discarded, because the file is read again.
    ''' </summary>
    Public Sub Reload()

        'Need to set the dictionary document to nothing so it will create a new document
        xmlDictionary = New XmlDocument
        xmlDictionary.Load(strDefaultDictionary)

        ' Clear / Initialize the data tables
        InitializeDataTables()

        xmlCustomDictionary = Nothing

        'Set the customization flag to false as there is no custom set yet
        boolIsCustomized = False
    End Sub

    ''' <summary>
    ''' Expects /d/s elements with attributes i and c, each child having attributes i and n.
    ''' There is no Try here. A missing attribute, or a child without attributes, throws to the
    ''' caller after earlier entries are already written into xmlDictionary, and the flag and
    ''' caches are then left unchanged. Repeated calls accumulate; only Reload returns to the
    ''' file's content.
    ''' </summary>
    Public Sub AddCustomEnumerations(ByVal xmlCustomEnumerationSet As XmlDocument)

        Dim strXpath As String
        Dim xmlSiteList As XmlNodeList
        Dim xmlSite As XmlNode
        Dim xmlEnum As XmlNode
        Dim strSetID As String
        Dim strSetString As String
        Dim strEnumID As String
        Dim strEnumString As String

        'Load a list of the sites in the control file we are interested in
        strXpath = "/d/s"
        xmlSiteList = xmlCustomEnumerationSet.SelectNodes(strXpath)

        'Load the set of custom enumeration strings to the dictionary
        For Each xmlSite In xmlSiteList

            'Get the enumeration set id and name
            strSetID = xmlSite.Attributes("i").Value.ToString
            strSetString = xmlSite.Attributes("c").Value.ToString

            'Get the enumerations in the set
            For Each xmlEnum In xmlSite.ChildNodes
                strEnumID = xmlEnum.Attributes("i").Value.ToString
                strEnumString = xmlEnum.Attributes("n").Value.ToString

                'Set the string to the dictionary XML
                SetMSEAStringToDictionary(strSetID, strEnumID, strEnumString)
            Next
        Next

        boolIsCustomized = True
        xmlCustomDictionary = xmlCustomEnumerationSet
        ' The cache reset comes last so that lookups pick up the merged strings.
        ' SetMSEAStringToDictionary does not invalidate the caches itself.
        InitializeDataTables()
    End Sub

    Public Sub AddAttribute(ByVal xmlDoc As XmlDocument, ByRef xmlElem As XmlElement, ByVal strName As String, ByVal strValue As String)
        Try
            If (Len(strName) > 0) Then
                Dim xmlAttribute As XmlAttribute = xmlDoc.CreateAttribute(strName)
                If Not (xmlAttribute Is Nothing) Then
                    xmlAttribute.Value = strValue
                    xmlElem.Attributes.Append(xmlAttribute)
                End If
            End If
        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        End Try
    End Sub

    ''' <summary>
    ''' Two passes. The first collects the ids of every set, anywhere in the dictionary, that
    ''' holds an enum whose string contains strFilter. The second returns the enums of
    ''' strEnumerationSet whose own enum id equals one of those set ids, so the requested set
    ''' acts as an index of other sets. Example: set 100 holds enums 5 and 6, and set 5 holds
    ''' "Chiller Plant". Filter "CHILL" collects {"5"} and returns only enum 5 of set 100.
    ''' </summary>
    Public Function GetMSEAEnumSetFromDictionaryFilteredByString(ByVal strEnumerationSet As String, ByRef strEnumStrings() As String, ByRef strEnumID() As String, ByVal strFilter As String) As Boolean
        Try
            Dim strXpath As String
            Dim xmlSetList As XmlNodeList
            Dim xmlEnum As XmlNode
            Dim xmlEnum2 As XmlNode
            Dim I As Integer
            Dim Z As Integer
            Dim strDisplayString As String
            Dim strValue As String
            Dim strfilterresults() As String
            Dim parentid As String
            Dim strEnumVersion As String
            Dim boolFound As Boolean
            Dim xmlTempEnum As XmlNode


            ' Initialize the string and enum ID arrays to null prior to returning them
            strEnumStrings = Nothing
            strEnumID = Nothing

            'Lower case to work with
            strFilter = LCase(strFilter)

            ' Get the enumstrings that contain the filter
            strXpath = "/dictionary/set/enum[contains(translate(@string, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')," & XPathLiteral(strFilter) & ")]"
            xmlSetList = xmlDictionary.SelectNodes(strXpath)
            ' Starts zero-length so that UBound = -1 means nothing has been collected yet.
            ReDim strfilterresults(-1)

            'loop those and get rid of duplicates parentids @id
            For Each xmlTempEnum In xmlSetList
                xmlEnum2 = xmlTempEnum.ParentNode
                parentid = xmlEnum2.Attributes("id").Value.ToString

                If (UBound(strfilterresults) = -1) Then
                    ReDim Preserve strfilterresults(0)
                    strfilterresults(0) = parentid
                Else
                    boolFound = False

                    'Loop though the array to see if the ID is already added
                    For Z = 0 To UBound(strfilterresults)
                        If (parentid = strfilterresults(Z)) Then
                            boolFound = True
                            Exit For
                        End If
                    Next


                    If (boolFound = False) Then
                        ReDim Preserve strfilterresults(UBound(strfilterresults) + 1)
                        strfilterresults(UBound(strfilterresults)) = parentid
                    End If
                End If

            Next

            'Get the xmlnodelist for the set in question
            strXpath = "/dictionary/set[@id='" & strEnumerationSet & "']"
            xmlSetList = xmlDictionary.SelectNodes(strXpath)

            'If strings were found, add them to our string array so we can return it
            If (xmlSetList.Count > 0) Then
                If (xmlSetList(0).ChildNodes.Count > 0) Then

                    ' These are zero-length, not Nothing. A set with children but no matching
                    ' ids returns True with empty arrays. A set with no children returns True
                    ' with both arrays Nothing.
                    ReDim strEnumID(-1)
                    ReDim strEnumStrings(-1)

                    ' For each of the child nodes, check the attributes. Everything must have a string but not everything will have a version number
                    ' so we need to check for that first.
                    ' For the string, if the version number exists, then it is appended in parentheses. 
                    ' If there is no version number, then we just return the string without anything additional
                    I = 0
                    For Each xmlEnum In xmlSetList(0).ChildNodes
                        strValue = xmlEnum.Attributes("id").Value.ToString
                        strDisplayString = xmlEnum.Attributes("string").Value.ToString

                        If Not xmlEnum.Attributes("version") Is Nothing Then
                            strEnumVersion = xmlEnum.Attributes("version").Value
                        Else
                            strEnumVersion = ""
                        End If

                        If Not (strEnumVersion = "") Then
                            strDisplayString += " (v" & strEnumVersion & ")"
                        End If


                        'loop through filterresults and add to the arrays if it matches
                        For Z = 0 To UBound(strfilterresults)
                            If (strValue = strfilterresults(Z)) Then
                                ReDim Preserve strEnumID(I)
                                ReDim Preserve strEnumStrings(I)

                                strEnumID(I) = strValue
                                strEnumStrings(I) = strDisplayString
                                I = I + 1
                            End If
                        Next
                    Next
                End If

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Return False
        End Try
    End Function

    'Returns the text as an XPath string literal, quoted to suit the quotes it contains
    Private Function XPathLiteral(ByVal strValue As String) As String
        If InStr(strValue, "'") = 0 Then Return "'" & strValue & "'"
        If InStr(strValue, """") = 0 Then Return """" & strValue & """"
        Return "concat('" & strValue.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' Replaces both tables rather than clearing them, which drops every cached lookup. Both
    ''' are keyed by (SetID, EnumID), so one set cannot cache the same enum id twice.
    ''' </summary>
    Public Sub InitializeDataTables()
        Try
            dtEnumStringCache = New DataTable
            dtEnumStringCache.Columns.Add("SetID", GetType(Integer))
            dtEnumStringCache.Columns.Add("EnumID", GetType(Integer))
            dtEnumStringCache.Columns.Add("EnumString", GetType(String))

            'Build the primary key
            Dim objKeys(1) As DataColumn
            objKeys(0) = dtEnumStringCache.Columns("SetID")
            objKeys(1) = dtEnumStringCache.Columns("EnumID")
            dtEnumStringCache.PrimaryKey = objKeys

            dtEnumSetCache = New DataTable
            dtEnumSetCache.Columns.Add("SetID", GetType(Integer))
            dtEnumSetCache.Columns.Add("EnumID", GetType(Integer))
            dtEnumSetCache.Columns.Add("EnumString", GetType(String))

            'Build the primary key
            Dim objSetKeys(1) As DataColumn
            objSetKeys(0) = dtEnumSetCache.Columns("SetID")
            objSetKeys(1) = dtEnumSetCache.Columns("EnumID")
            dtEnumSetCache.PrimaryKey = objSetKeys

        Catch ex As Exception
            Dim strFunctionName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        End Try
    End Sub


#End Region

End Class
