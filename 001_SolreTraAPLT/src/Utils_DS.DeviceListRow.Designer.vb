Option Strict Off
Option Explicit On

Partial Public Class Utils_DS
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DeviceGroupDataTable
        Inherits Global.System.Data.TypedTableBase(Of DeviceGroupRow)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Private Sub InitClass()
            Me.columnModelName = New Global.System.Data.DataColumn("ModelName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnModelName)
            Me.columnProcessStatus = New Global.System.Data.DataColumn("ProcessStatus", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProcessStatus)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnModelName}, true))
            Me.columnModelName.AllowDBNull = false
            Me.columnModelName.Unique = true
            Me.columnModelName.DefaultValue = CType("", String)
            Me.columnModelName.MaxLength = 50
            Me.columnProcessStatus.DefaultValue = CType(0,Short)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function NewDeviceGroupRow() As DeviceGroupRow
            Return CType(Me.NewRow,DeviceGroupRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New DeviceGroupRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(DeviceGroupRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.DeviceGroupRowChangedEvent) Is Nothing) Then
                RaiseEvent DeviceGroupRowChanged(Me, New DeviceGroupRowChangeEvent(CType(e.Row,DeviceGroupRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.DeviceGroupRowChangingEvent) Is Nothing) Then
                RaiseEvent DeviceGroupRowChanging(Me, New DeviceGroupRowChangeEvent(CType(e.Row,DeviceGroupRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.DeviceGroupRowDeletedEvent) Is Nothing) Then
                RaiseEvent DeviceGroupRowDeleted(Me, New DeviceGroupRowChangeEvent(CType(e.Row,DeviceGroupRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.DeviceGroupRowDeletingEvent) Is Nothing) Then
                RaiseEvent DeviceGroupRowDeleting(Me, New DeviceGroupRowChangeEvent(CType(e.Row,DeviceGroupRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub RemoveDeviceGroupRow(ByVal row As DeviceGroupRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As Utils_DS = New Utils_DS()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "DeviceGroupDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class DeviceListRow
        Inherits Global.System.Data.DataRow
        
        Private tableDeviceList As DeviceListDataTable
        
        Private Shared DownloadStartTime_nullValue As Date = Date.Parse("1901-01-01T01:00:00")
        
        Private Shared DownloadEndTime_nullValue As Date = Date.Parse("1901-01-01T01:00:00")
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableDeviceList = CType(Me.Table,DeviceListDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property RowIndex() As Integer
            Get
                If Me.IsRowIndexNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableDeviceList.RowIndexColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.RowIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Selected() As Boolean
            Get
                If Me.IsSelectedNull Then
                    Return False
                Else
                    Return CType(Me(Me.tableDeviceList.SelectedColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.SelectedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Discovered() As Boolean
            Get
                If Me.IsDiscoveredNull Then
                    Return False
                Else
                    Return CType(Me(Me.tableDeviceList.DiscoveredColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DiscoveredColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DeviceName() As String
            Get
                If Me.IsDeviceNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.DeviceNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DeviceNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ModelName() As String
            Get
                If Me.IsModelNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.ModelNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ModelNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MainCodeVersion() As String
            Get
                If Me.IsMainCodeVersionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.MainCodeVersionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.MainCodeVersionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property BootCodeVersion() As String
            Get
                If Me.IsBootCodeVersionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.BootCodeVersionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.BootCodeVersionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MACAddress() As UInteger
            Get
                If Me.IsMACAddressNull Then
                    Return CType(0,UInteger)
                Else
                    Return CType(Me(Me.tableDeviceList.MACAddressColumn),UInteger)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.MACAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InstanceNumber() As ULong
            Get
                If Me.IsInstanceNumberNull Then
                    Return CType(0,ULong)
                Else
                    Return CType(Me(Me.tableDeviceList.InstanceNumberColumn),ULong)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.InstanceNumberColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ControllerNumber() As UInteger
            Get
                Return CType(Me(Me.tableDeviceList.ControllerNumberColumn),UInteger)
            End Get
            Set
                Me(Me.tableDeviceList.ControllerNumberColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DHCPEnabled() As Boolean
            Get
                If Me.IsDHCPEnabledNull Then
                    Return False
                Else
                    Return CType(Me(Me.tableDeviceList.DHCPEnabledColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DHCPEnabledColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPAddress() As String
            Get
                If Me.IsIPAddressNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.IPAddressColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.IPAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPMask() As String
            Get
                If Me.IsIPMaskNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.IPMaskColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.IPMaskColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPRouter() As String
            Get
                If Me.IsIPRouterNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.IPRouterColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.IPRouterColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property CAFfilename() As String
            Get
                If Me.IsCAFfilenameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.CAFfilenameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.CAFfilenameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ParamsTemplate() As String
            Get
                If Me.IsParamsTemplateNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.ParamsTemplateColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ParamsTemplateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Status() As String
            Get
                If Me.IsStatusNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.StatusColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.StatusColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ComputerName() As String
            Get
                If Me.IsComputerNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.ComputerNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ComputerNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ProcessStatus() As Short
            Get
                If Me.IsProcessStatusNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableDeviceList.ProcessStatusColumn),Short)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ProcessStatusColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property LoadActionDisplay() As String
            Get
                If Me.IsLoadActionDisplayNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.LoadActionDisplayColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.LoadActionDisplayColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ACSVersion() As Byte
            Get
                If Me.IsACSVersionNull Then
                    Return CType(0,Byte)
                Else
                    Return CType(Me(Me.tableDeviceList.ACSVersionColumn),Byte)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ACSVersionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DMCSVersion() As Byte
            Get
                If Me.IsDMCSVersionNull Then
                    Return CType(0,Byte)
                Else
                    Return CType(Me(Me.tableDeviceList.DMCSVersionColumn),Byte)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DMCSVersionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property RouterMACAddress() As Byte
            Get
                If Me.IsRouterMACAddressNull Then
                    Return CType(0,Byte)
                Else
                    Return CType(Me(Me.tableDeviceList.RouterMACAddressColumn),Byte)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.RouterMACAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property SystemName() As String
            Get
                If Me.IsSystemNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.SystemNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.SystemNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ModelEnum() As UInteger
            Get
                If Me.IsModelEnumNull Then
                    Return CType(0,UInteger)
                Else
                    Return CType(Me(Me.tableDeviceList.ModelEnumColumn),UInteger)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ModelEnumColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Description() As String
            Get
                If Me.IsDescriptionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.DescriptionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DescriptionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property BACoid() As String
            Get
                If Me.IsBACoidNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.BACoidColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.BACoidColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ActivateAfterTransfer() As Boolean
            Get
                If Me.IsActivateAfterTransferNull Then
                    Return CType(true,Boolean)
                Else
                    Return CType(Me(Me.tableDeviceList.ActivateAfterTransferColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ActivateAfterTransferColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property EnableLogicWhenActivated() As Boolean
            Get
                If Me.IsEnableLogicWhenActivatedNull Then
                    Return False
                Else
                    Return CType(Me(Me.tableDeviceList.EnableLogicWhenActivatedColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.EnableLogicWhenActivatedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property LoadActionString() As String
            Get
                If Me.IsLoadActionStringNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.LoadActionStringColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.LoadActionStringColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Orig_InstNumber() As ULong
            Get
                If Me.IsOrig_InstNumberNull Then
                    Return CType(0,ULong)
                Else
                    Return CType(Me(Me.tableDeviceList.Orig_InstNumberColumn),ULong)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.Orig_InstNumberColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DownloadStatus() As String
            Get
                If Me.IsDownloadStatusNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.DownloadStatusColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DownloadStatusColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ForceBootDownload() As Boolean
            Get
                If Me.IsForceBootDownloadNull Then
                    Return CType(false,Boolean)
                Else
                    Return CType(Me(Me.tableDeviceList.ForceBootDownloadColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ForceBootDownloadColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ForceMainDownload() As Boolean
            Get
                If Me.IsForceMainDownloadNull Then
                    Return CType(false,Boolean)
                Else
                    Return CType(Me(Me.tableDeviceList.ForceMainDownloadColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ForceMainDownloadColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DownloadStartTime() As Date
            Get
                If Me.IsDownloadStartTimeNull Then
                    Return CType(DownloadStartTime_nullValue,Date)
                Else
                    Return CType(Me(Me.tableDeviceList.DownloadStartTimeColumn),Date)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DownloadStartTimeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DownloadEndTime() As Date
            Get
                If Me.IsDownloadEndTimeNull Then
                    Return CType(DownloadEndTime_nullValue,Date)
                Else
                    Return CType(Me(Me.tableDeviceList.DownloadEndTimeColumn),Date)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DownloadEndTimeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property TransferType() As Byte
            Get
                If Me.IsTransferTypeNull Then
                    Return CType(255,Byte)
                Else
                    Return CType(Me(Me.tableDeviceList.TransferTypeColumn),Byte)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.TransferTypeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ACSToDownload() As Byte
            Get
                If Me.IsACSToDownloadNull Then
                    Return CType(0,Byte)
                Else
                    Return CType(Me(Me.tableDeviceList.ACSToDownloadColumn),Byte)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.ACSToDownloadColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DMCToDownload() As Byte
            Get
                If Me.IsDMCToDownloadNull Then
                    Return CType(0,Byte)
                Else
                    Return CType(Me(Me.tableDeviceList.DMCToDownloadColumn),Byte)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DMCToDownloadColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property BootDownloadLocked() As Boolean
            Get
                If Me.IsBootDownloadLockedNull Then
                    Return CType(true,Boolean)
                Else
                    Return CType(Me(Me.tableDeviceList.BootDownloadLockedColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.BootDownloadLockedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MainDownloadLocked() As Boolean
            Get
                If Me.IsMainDownloadLockedNull Then
                    Return CType(true,Boolean)
                Else
                    Return CType(Me(Me.tableDeviceList.MainDownloadLockedColumn),Boolean)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.MainDownloadLockedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DeviceObject() As Object
            Get
                If Me.IsDeviceObjectNull Then
                    Return Nothing
                Else
                    Return Me(Me.tableDeviceList.DeviceObjectColumn)
                End If
            End Get
            Set
                Me(Me.tableDeviceList.DeviceObjectColumn) = value
            End Set
        End Property
        
    End Class
    
End Class
