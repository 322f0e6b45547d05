Partial Public Class ImpExpExcel_DS
    Inherits Global.System.Data.DataSet
    
    Partial Public Class ieDeviceList03DataTable
        Inherits Global.System.Data.TypedTableBase(Of ieDeviceList03Row)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnSelected = MyBase.Columns("Selected")
            Me.columnDiscovered = MyBase.Columns("Discovered")
            Me.columnStatus = MyBase.Columns("Status")
            Me.columnDeviceName = MyBase.Columns("DeviceName")
            Me.columnModelName = MyBase.Columns("ModelName")
            Me.columnControllerNumber = MyBase.Columns("ControllerNumber")
            Me.columnMACAddress = MyBase.Columns("MACAddress")
            Me.columnInstanceNumber = MyBase.Columns("InstanceNumber")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Private Sub InitClass()
            Me.columnSelected = New Global.System.Data.DataColumn("Selected", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSelected)
            Me.columnDiscovered = New Global.System.Data.DataColumn("Discovered", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDiscovered)
            Me.columnStatus = New Global.System.Data.DataColumn("Status", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatus)
            Me.columnDeviceName = New Global.System.Data.DataColumn("DeviceName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDeviceName)
            Me.columnModelName = New Global.System.Data.DataColumn("ModelName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnModelName)
            Me.columnControllerNumber = New Global.System.Data.DataColumn("ControllerNumber", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnControllerNumber)
            Me.columnMACAddress = New Global.System.Data.DataColumn("MACAddress", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMACAddress)
            Me.columnInstanceNumber = New Global.System.Data.DataColumn("InstanceNumber", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInstanceNumber)
            Me.columnSelected.DefaultValue = CType("", String)
            Me.columnDiscovered.DefaultValue = CType("", String)
            Me.columnStatus.DefaultValue = CType("", String)
            Me.columnDeviceName.DefaultValue = CType("", String)
            Me.columnModelName.DefaultValue = CType("", String)
            Me.columnControllerNumber.DefaultValue = CType("", String)
            Me.columnMACAddress.DefaultValue = CType("", String)
            Me.columnInstanceNumber.DefaultValue = CType("", String)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function NewieDeviceList03Row() As ieDeviceList03Row
            Return CType(Me.NewRow,ieDeviceList03Row)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ieDeviceList03Row(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ieDeviceList03Row)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent ieDeviceList03RowChanged(Me, New ieDeviceList03RowChangeEvent(CType(e.Row,ieDeviceList03Row), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent ieDeviceList03RowChanging(Me, New ieDeviceList03RowChangeEvent(CType(e.Row,ieDeviceList03Row), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent ieDeviceList03RowDeleted(Me, New ieDeviceList03RowChangeEvent(CType(e.Row,ieDeviceList03Row), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent ieDeviceList03RowDeleting(Me, New ieDeviceList03RowChangeEvent(CType(e.Row,ieDeviceList03Row), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub RemoveieDeviceList03Row(ByVal row As ieDeviceList03Row)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As ImpExpExcel_DS = New ImpExpExcel_DS()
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
            attribute2.FixedValue = "ieDeviceList03DataTable"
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
    Public Class ImportColumnsDefinitionRow
        Inherits Global.System.Data.DataRow
        
        Private tableImportColumnsDefinition As ImportColumnsDefinitionDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableImportColumnsDefinition = CType(Me.Table,ImportColumnsDefinitionDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ColumnName() As String
            Get
                Return CType(Me(Me.tableImportColumnsDefinition.ColumnNameColumn),String)
            End Get
            Set
                Me(Me.tableImportColumnsDefinition.ColumnNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Mandatory() As Boolean
            Get
                Return CType(Me(Me.tableImportColumnsDefinition.MandatoryColumn),Boolean)
            End Get
            Set
                Me(Me.tableImportColumnsDefinition.MandatoryColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property WasUsedByImport() As Boolean
            Get
                Return CType(Me(Me.tableImportColumnsDefinition.WasUsedByImportColumn),Boolean)
            End Get
            Set
                Me(Me.tableImportColumnsDefinition.WasUsedByImportColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MustContainValue() As Boolean
            Get
                Return CType(Me(Me.tableImportColumnsDefinition.MustContainValueColumn),Boolean)
            End Get
            Set
                Me(Me.tableImportColumnsDefinition.MustContainValueColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MaxLength() As Integer
            Get
                Return CType(Me(Me.tableImportColumnsDefinition.MaxLengthColumn),Integer)
            End Get
            Set
                Me(Me.tableImportColumnsDefinition.MaxLengthColumn) = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class ExportColumnsDefinitionRow
        Inherits Global.System.Data.DataRow
        
        Private tableExportColumnsDefinition As ExportColumnsDefinitionDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableExportColumnsDefinition = CType(Me.Table,ExportColumnsDefinitionDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ColumnName() As String
            Get
                Return CType(Me(Me.tableExportColumnsDefinition.ColumnNameColumn),String)
            End Get
            Set
                Me(Me.tableExportColumnsDefinition.ColumnNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Style() As Integer
            Get
                Return CType(Me(Me.tableExportColumnsDefinition.StyleColumn),Integer)
            End Get
            Set
                Me(Me.tableExportColumnsDefinition.StyleColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Width() As Integer
            Get
                Return CType(Me(Me.tableExportColumnsDefinition.WidthColumn),Integer)
            End Get
            Set
                Me(Me.tableExportColumnsDefinition.WidthColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DataType() As String
            Get
                If Me.IsDataTypeNull Then
                    Return "System.String"
                Else
                    Return CType(Me(Me.tableExportColumnsDefinition.DataTypeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableExportColumnsDefinition.DataTypeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsDataTypeNull() As Boolean
            Return Me.IsNull(Me.tableExportColumnsDefinition.DataTypeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetDataTypeNull()
            Me(Me.tableExportColumnsDefinition.DataTypeColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class ieDeviceList02Row
        Inherits Global.System.Data.DataRow
        
        Private tableieDeviceList02 As ieDeviceList02DataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableieDeviceList02 = CType(Me.Table,ieDeviceList02DataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Selected() As String
            Get
                If Me.IsSelectedNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.SelectedColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.SelectedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Discovered() As String
            Get
                If Me.IsDiscoveredNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.DiscoveredColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.DiscoveredColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Status() As String
            Get
                If Me.IsStatusNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.StatusColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.StatusColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ComputerName() As String
            Get
                If Me.IsComputerNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.ComputerNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.ComputerNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property SystemName() As String
            Get
                If Me.IsSystemNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.SystemNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.SystemNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DeviceName() As String
            Get
                If Me.IsDeviceNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.DeviceNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.DeviceNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ModelName() As String
            Get
                If Me.IsModelNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.ModelNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.ModelNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ControllerNumber() As String
            Get
                If Me.IsControllerNumberNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.ControllerNumberColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.ControllerNumberColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MACAddress() As String
            Get
                If Me.IsMACAddressNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.MACAddressColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.MACAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InstanceNumber() As String
            Get
                If Me.IsInstanceNumberNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.InstanceNumberColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.InstanceNumberColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property CAFFilename() As String
            Get
                If Me.IsCAFFilenameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.CAFFilenameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.CAFFilenameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DHCPEnabled() As String
            Get
                If Me.IsDHCPEnabledNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.DHCPEnabledColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.DHCPEnabledColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPAddress() As String
            Get
                If Me.IsIPAddressNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.IPAddressColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.IPAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPMask() As String
            Get
                If Me.IsIPMaskNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.IPMaskColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.IPMaskColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPRouter() As String
            Get
                If Me.IsIPRouterNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.IPRouterColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.IPRouterColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ActivateAfterTransfer() As String
            Get
                If Me.IsActivateAfterTransferNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.ActivateAfterTransferColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.ActivateAfterTransferColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property EnableLogicWhenActivated() As String
            Get
                If Me.IsEnableLogicWhenActivatedNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.EnableLogicWhenActivatedColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.EnableLogicWhenActivatedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MainCodeVersion() As String
            Get
                If Me.IsMainCodeVersionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.MainCodeVersionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.MainCodeVersionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property BootCodeVersion() As String
            Get
                If Me.IsBootCodeVersionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.BootCodeVersionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.BootCodeVersionColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ForceBootDownload() As String
            Get
                If Me.IsForceBootDownloadNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.ForceBootDownloadColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.ForceBootDownloadColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ForceMainDownload() As String
            Get
                If Me.IsForceMainDownloadNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableieDeviceList02.ForceMainDownloadColumn),String)
                End If
            End Get
            Set
                Me(Me.tableieDeviceList02.ForceMainDownloadColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsSelectedNull() As Boolean
            Return Me.IsNull(Me.tableieDeviceList02.SelectedColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetSelectedNull()
            Me(Me.tableieDeviceList02.SelectedColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsDiscoveredNull() As Boolean
            Return Me.IsNull(Me.tableieDeviceList02.DiscoveredColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetDiscoveredNull()
            Me(Me.tableieDeviceList02.DiscoveredColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsStatusNull() As Boolean
            Return Me.IsNull(Me.tableieDeviceList02.StatusColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetStatusNull()
            Me(Me.tableieDeviceList02.StatusColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsComputerNameNull() As Boolean
            Return Me.IsNull(Me.tableieDeviceList02.ComputerNameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetComputerNameNull()
            Me(Me.tableieDeviceList02.ComputerNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsSystemNameNull() As Boolean
            Return Me.IsNull(Me.tableieDeviceList02.SystemNameColumn)
        End Function
        
    End Class
    
End Class
