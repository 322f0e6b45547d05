' Turns an XML query response into a typed table of command status rows, and keeps a flag that
' tells the caller whether to query again. ParseXML replaces the table's rows with one row per
' matched element and copies the first row's values into the read-only properties. It sets
' NeedRefresh when any row reports a command still in progress. Reset empties the table and those
' properties and raises NeedRefresh. Both methods work on whichever table StatusTable currently
' holds, and errors go to ErrHnd instead of being thrown.
Imports System.Xml
Imports System.Reflection

Public Class ClsCommandStatus
    ''' <summary>
    ''' Starts True, so a new instance reports that data must be fetched before ParseXML has run
    ''' once.
    ''' </summary>
    Private m_NeedRefresh As Boolean = True
    ''' <summary>
    ''' Reset and ParseXML clear and fill this instance in place, so a caller holding the table from
    ''' StatusTable sees the new rows. Assigning a new table through the setter sends later parses
    ''' to that table.
    ''' </summary>
    Private mdtStatusTable As New DataSet_Info.dtCommandStatusDataTable

#Region "Table Properties"
    Public Property NeedRefresh() As Boolean
        Get
            Return m_NeedRefresh
        End Get
        Set(Value As Boolean)
            m_NeedRefresh = Value
        End Set
    End Property

    Public Property StatusTable() As DataSet_Info.dtCommandStatusDataTable
        Get
            Return mdtStatusTable
        End Get
        Set(Value As DataSet_Info.dtCommandStatusDataTable)
            mdtStatusTable = Value
        End Set
    End Property
#End Region

#Region "Read Only Properties"
    ''' <summary>
    ''' These fields mirror the first row of the last parse. They change only when ParseXML reaches
    ''' at least one row node, so a response with no rows empties the table but leaves them at their
    ''' earlier values.
    ''' </summary>
    Private m_Selected As Boolean
    Public ReadOnly Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
    End Property

    Private m_Progress As UShort
    Public ReadOnly Property Progress() As UShort
        Get
            Return m_Progress
        End Get
    End Property

    Private m_CommandState As Integer
    Public ReadOnly Property CommandState() As Integer
        Get
            Return m_CommandState
        End Get
    End Property

    Private m_StatusMessage As String
    Public ReadOnly Property StatusMessage() As String
        Get
            Return m_StatusMessage
        End Get
    End Property

    Private m_StatusEnumValue As Integer
    Public ReadOnly Property StatusEnumValue() As Integer
        Get
            Return m_StatusEnumValue
        End Get
    End Property

    Private m_Operation As Integer
    Public ReadOnly Property Operation() As Integer
        Get
            Return m_Operation
        End Get
    End Property

    Private m_NetworkNumber As UShort
    Public ReadOnly Property NetworkNumber() As UShort
        Get
            Return m_NetworkNumber
        End Get
    End Property

    Private m_MacAddress As UShort
    Public ReadOnly Property MacAddress() As UShort
        Get
            Return m_MacAddress
        End Get
    End Property

    Private m_ProductCode As String
    Public ReadOnly Property ProductCode() As String
        Get
            Return m_ProductCode
        End Get
    End Property

    Private m_CommandId As ULong
    Public ReadOnly Property CommandId() As ULong
        Get
            Return m_CommandId
        End Get
    End Property

    Private m_RouterMacAddress As UShort
    Public ReadOnly Property RouterMacAddress() As UShort
        Get
            Return m_RouterMacAddress
        End Get
    End Property

    Private m_InstanceNumber As UInteger
    Public ReadOnly Property InstanceNumber() As UInteger
        Get
            Return m_InstanceNumber
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Returns the object to its starting state, with NeedRefresh back at True so the next check
    ''' asks for fresh data.
    ''' </summary>
    Friend Sub Reset()
        Try
            m_NeedRefresh = True
            mdtStatusTable.Clear()
            m_Selected = False
            m_Progress = 0
            m_CommandState = 0
            m_StatusMessage = ""
            m_StatusEnumValue = 0
            m_Operation = 0
            m_NetworkNumber = 0
            m_MacAddress = 0
            m_ProductCode = ""
            m_CommandId = 0
            m_RouterMacAddress = 0
            m_InstanceNumber = 0
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Expects the whole response document. Rows are read in document order, and the first one
    ''' becomes the source of the read-only properties.
    ''' </summary>
    Friend Sub ParseXML(xml_String As String)
        Try
            Dim doc As New XmlDocument
            ' Without a resolver, LoadXml does not fetch external DTDs or entities named in the
            ' response.
            doc.XmlResolver = Nothing
            doc.LoadXml(xml_String)

            ' A response of any other shape matches no nodes, which leaves the table empty and
            ' NeedRefresh False.
            Dim nodes As XmlNodeList = doc.SelectNodes("/Response/QueryResult/RecordsetXml/xml/CommandStatus/row")
            Dim row As DataSet_Info.dtCommandStatusRow
            ' This runs only after LoadXml succeeds. Malformed XML goes to the Catch and
            ' leaves the previous rows untouched.
            mdtStatusTable.Rows.Clear()
            ' Marks the first node, so only its values are copied to the read-only properties.
            Dim moveFirst As Boolean = True
            ' Cleared before the loop, so it ends True only if some row or a failure sets it
            ' again.
            m_NeedRefresh = False
            For Each node As XmlNode In nodes
                row = mdtStatusTable.NewdtCommandStatusRow()
                With row
                    ' Every parsed row starts unselected, so Selected on this object is False
                    ' after any parse that reads a row.
                    .Selected = False
                    ' Table column names double as the XML attribute names. A missing
                    ' attribute makes ItemOf return Nothing, so .Value throws and the Catch ends
                    ' the loop. Rows already added stay in the table.
                    .Progress = ClsUtility.GetUShort(node.Attributes.ItemOf(mdtStatusTable.ProgressColumn.ColumnName).Value, 0, 0)
                    .CommandState = GetInt(node.Attributes.ItemOf(mdtStatusTable.CommandStateColumn.ColumnName).Value, 0, 0)
                    .StatusMessage = node.Attributes.ItemOf(mdtStatusTable.StatusMessageColumn.ColumnName).Value
                    .StatusEnumValue = GetInt(node.Attributes.ItemOf(mdtStatusTable.StatusEnumValueColumn.ColumnName).Value, 0, 0)
                    .Operation = GetInt(node.Attributes.ItemOf(mdtStatusTable.OperationColumn.ColumnName).Value, 0, 0)
                    .NetworkNumber = ClsUtility.GetUShort(node.Attributes.ItemOf(mdtStatusTable.NetworkNumberColumn.ColumnName).Value, 0, 0)
                    .MacAddress = ClsUtility.GetUShort(node.Attributes.ItemOf(mdtStatusTable.MacAddressColumn.ColumnName).Value, 0, 0)
                    .ProductCode = node.Attributes.ItemOf(mdtStatusTable.ProductCodeColumn.ColumnName).Value
                    .CommandId = ClsUtility.GetULong(node.Attributes.ItemOf(mdtStatusTable.CommandIdColumn.ColumnName).Value, 0UL, 0UL)
                    .RouterMacAddress = ClsUtility.GetUShort(node.Attributes.ItemOf(mdtStatusTable.RouterMacAddressColumn.ColumnName).Value, 0, 0)
                    .InstanceNumber = GetUInt(node.Attributes.ItemOf(mdtStatusTable.InstanceNumberColumn.ColumnName).Value, 0UI, 0UI)
                    ' Once one row has set the flag, later rows skip the check. For example,
                    ' states Completed then Executing leave the flag False after the first row and
                    ' True after the second.
                    If Not m_NeedRefresh Then
                        ' Queued, executing, waiting, rerouting and pressurizing states mean the
                        ' command is still running. Finished or cancel-pending states, and any
                        ' value not listed, leave the flag unchanged.
                        Select Case CType(.CommandState, DataSet_Info.CommandStateEnum)
                            Case DataSet_Info.CommandStateEnum.CommandQueued
                                m_NeedRefresh = True
                            Case DataSet_Info.CommandStateEnum.CommandExecuting
                                m_NeedRefresh = True
                            Case DataSet_Info.CommandStateEnum.CommandWaiting
                                m_NeedRefresh = True
                            Case DataSet_Info.CommandStateEnum.CommandReRouting
                                m_NeedRefresh = True
                            Case DataSet_Info.CommandStateEnum.CommandPressurizingTrunk
                                m_NeedRefresh = True
                            Case DataSet_Info.CommandStateEnum.CommandPressurizingDevice
                                m_NeedRefresh = True
                            Case DataSet_Info.CommandStateEnum.CommandCompleted
                            Case DataSet_Info.CommandStateEnum.CommandFailed
                            Case DataSet_Info.CommandStateEnum.CommandCancelled
                            Case DataSet_Info.CommandStateEnum.CommandTimedOut
                            Case DataSet_Info.CommandStateEnum.CommandCancelPending
                        End Select
                    End If
                End With
                ' The copy happens before the row is added, so if the first node fails to parse,
                ' the properties keep their old values.
                If moveFirst Then
                    With row
                        m_Selected = .Selected
                        m_Progress = .Progress
                        m_CommandState = .CommandState
                        m_StatusMessage = .StatusMessage
                        m_StatusEnumValue = .StatusEnumValue
                        m_Operation = .Operation
                        m_NetworkNumber = .NetworkNumber
                        m_MacAddress = .MacAddress
                        m_ProductCode = .ProductCode
                        m_CommandId = .CommandId
                        m_RouterMacAddress = .RouterMacAddress
                        m_InstanceNumber = .InstanceNumber
                    End With
                    moveFirst = False
                End If
                ' A row is added only after all its attributes were read, so a node that throws
                ' adds nothing.
                mdtStatusTable.AdddtCommandStatusRow(row)
            Next
        Catch ex As Exception
            ' A failed parse asks for a retry, whatever rows were already seen.
            m_NeedRefresh = True
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

End Class
