Partial Public Class Utils_DS
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DeviceListDataTable
        Inherits Global.System.Data.TypedTableBase(Of DeviceListRow)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Private Sub InitClass()
            Me.columnRowIndex = New Global.System.Data.DataColumn("RowIndex", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRowIndex)
            Me.columnSelected = New Global.System.Data.DataColumn("Selected", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSelected)
            Me.columnDiscovered = New Global.System.Data.DataColumn("Discovered", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDiscovered)
            Me.columnDeviceName = New Global.System.Data.DataColumn("DeviceName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDeviceName)
            Me.columnModelName = New Global.System.Data.DataColumn("ModelName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnModelName)
            Me.columnMainCodeVersion = New Global.System.Data.DataColumn("MainCodeVersion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMainCodeVersion)
            Me.columnBootCodeVersion = New Global.System.Data.DataColumn("BootCodeVersion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBootCodeVersion)
            Me.columnMACAddress = New Global.System.Data.DataColumn("MACAddress", GetType(UInteger), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMACAddress)
            Me.columnInstanceNumber = New Global.System.Data.DataColumn("InstanceNumber", GetType(ULong), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInstanceNumber)
            Me.columnControllerNumber = New Global.System.Data.DataColumn("ControllerNumber", GetType(UInteger), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnControllerNumber)
            Me.columnDHCPEnabled = New Global.System.Data.DataColumn("DHCPEnabled", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDHCPEnabled)
            Me.columnIPAddress = New Global.System.Data.DataColumn("IPAddress", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIPAddress)
            Me.columnIPMask = New Global.System.Data.DataColumn("IPMask", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIPMask)
            Me.columnIPRouter = New Global.System.Data.DataColumn("IPRouter", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIPRouter)
            Me.columnCAFfilename = New Global.System.Data.DataColumn("CAFfilename", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCAFfilename)
            Me.columnParamsTemplate = New Global.System.Data.DataColumn("ParamsTemplate", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParamsTemplate)
            Me.columnStatus = New Global.System.Data.DataColumn("Status", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatus)
            Me.columnComputerName = New Global.System.Data.DataColumn("ComputerName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnComputerName)
            Me.columnProcessStatus = New Global.System.Data.DataColumn("ProcessStatus", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProcessStatus)
            Me.columnLoadActionDisplay = New Global.System.Data.DataColumn("LoadActionDisplay", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLoadActionDisplay)
            Me.columnACSVersion = New Global.System.Data.DataColumn("ACSVersion", GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnACSVersion)
            Me.columnDMCSVersion = New Global.System.Data.DataColumn("DMCSVersion", GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDMCSVersion)
            Me.columnRouterMACAddress = New Global.System.Data.DataColumn("RouterMACAddress", GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRouterMACAddress)
            Me.columnSystemName = New Global.System.Data.DataColumn("SystemName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSystemName)
            Me.columnModelEnum = New Global.System.Data.DataColumn("ModelEnum", GetType(UInteger), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnModelEnum)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnBACoid = New Global.System.Data.DataColumn("BACoid", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBACoid)
            Me.columnActivateAfterTransfer = New Global.System.Data.DataColumn("ActivateAfterTransfer", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnActivateAfterTransfer)
            Me.columnEnableLogicWhenActivated = New Global.System.Data.DataColumn("EnableLogicWhenActivated", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEnableLogicWhenActivated)
            Me.columnLoadActionString = New Global.System.Data.DataColumn("LoadActionString", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLoadActionString)
            Me.columnOrig_InstNumber = New Global.System.Data.DataColumn("Orig_InstNumber", GetType(ULong), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrig_InstNumber)
            Me.columnDownloadStatus = New Global.System.Data.DataColumn("DownloadStatus", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDownloadStatus)
            Me.columnForceBootDownload = New Global.System.Data.DataColumn("ForceBootDownload", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnForceBootDownload)
            Me.columnForceMainDownload = New Global.System.Data.DataColumn("ForceMainDownload", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnForceMainDownload)
            Me.columnDownloadStartTime = New Global.System.Data.DataColumn("DownloadStartTime", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDownloadStartTime)
            Me.columnDownloadEndTime = New Global.System.Data.DataColumn("DownloadEndTime", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDownloadEndTime)
            Me.columnTransferType = New Global.System.Data.DataColumn("TransferType", GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTransferType)
            Me.columnACSToDownload = New Global.System.Data.DataColumn("ACSToDownload", GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnACSToDownload)
            Me.columnDMCToDownload = New Global.System.Data.DataColumn("DMCToDownload", GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDMCToDownload)
            Me.columnBootDownloadLocked = New Global.System.Data.DataColumn("BootDownloadLocked", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBootDownloadLocked)
            Me.columnMainDownloadLocked = New Global.System.Data.DataColumn("MainDownloadLocked", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMainDownloadLocked)
            Me.columnDeviceObject = New Global.System.Data.DataColumn("DeviceObject", GetType(Object), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDeviceObject)
            Me.columnOrig_DHCPEnabled = New Global.System.Data.DataColumn("Orig_DHCPEnabled", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrig_DHCPEnabled)
            Me.columnOrig_IPAddress = New Global.System.Data.DataColumn("Orig_IPAddress", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrig_IPAddress)
            Me.columnOrig_IPMask = New Global.System.Data.DataColumn("Orig_IPMask", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrig_IPMask)
            Me.columnOrig_IPRouter = New Global.System.Data.DataColumn("Orig_IPRouter", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrig_IPRouter)
            Me.columnInstanceNumberUpdated = New Global.System.Data.DataColumn("InstanceNumberUpdated", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInstanceNumberUpdated)
            Me.columnDHCPEnabledUpdated = New Global.System.Data.DataColumn("DHCPEnabledUpdated", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDHCPEnabledUpdated)
            Me.columnControllerInfoRetrieved = New Global.System.Data.DataColumn("ControllerInfoRetrieved", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnControllerInfoRetrieved)
            Me.columnObjectReference = New Global.System.Data.DataColumn("ObjectReference", GetType(Object), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnObjectReference)
            Me.columnCmdAction = New Global.System.Data.DataColumn("CmdAction", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCmdAction)
            Me.columnStatusCode = New Global.System.Data.DataColumn("StatusCode", GetType(UShort), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatusCode)
            Me.columnAttempt = New Global.System.Data.DataColumn("Attempt", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttempt)
            Me.columnRowIndex.DefaultValue = CType(0,Integer)
            Me.columnSelected.DefaultValue = False
            Me.columnDiscovered.DefaultValue = CType(false,Boolean)
            Me.columnDeviceName.DefaultValue = CType("",String)
            Me.columnDeviceName.MaxLength = 50
            Me.columnModelName.DefaultValue = CType("",String)
            Me.columnModelName.MaxLength = 50
            Me.columnMainCodeVersion.DefaultValue = CType("",String)
            Me.columnMainCodeVersion.MaxLength = 50
            Me.columnBootCodeVersion.DefaultValue = CType("",String)
            Me.columnBootCodeVersion.MaxLength = 50
            Me.columnMACAddress.DefaultValue = CType(0,UInteger)
            Me.columnInstanceNumber.DefaultValue = CType(0,ULong)
            Me.columnControllerNumber.AllowDBNull = false
            Me.columnControllerNumber.DefaultValue = CType(0,UInteger)
            Me.columnDHCPEnabled.DefaultValue = CType(false,Boolean)
            Me.columnIPAddress.DefaultValue = CType("",String)
            Me.columnIPAddress.MaxLength = 15
            Me.columnIPMask.DefaultValue = CType("",String)
            Me.columnIPMask.MaxLength = 15
            Me.columnIPRouter.DefaultValue = CType("",String)
            Me.columnIPRouter.MaxLength = 15
            Me.columnCAFfilename.DefaultValue = CType("",String)
            Me.columnCAFfilename.MaxLength = 255
            Me.columnParamsTemplate.DefaultValue = CType("",String)
            Me.columnParamsTemplate.MaxLength = 50
            Me.columnStatus.DefaultValue = CType("",String)
            Me.columnStatus.MaxLength = 255
            Me.columnComputerName.DefaultValue = CType("",String)
            Me.columnComputerName.MaxLength = 63
            Me.columnProcessStatus.DefaultValue = CType(0,Short)
            Me.columnLoadActionDisplay.DefaultValue = CType("",String)
            Me.columnACSVersion.DefaultValue = CType(0,Byte)
            Me.columnDMCSVersion.DefaultValue = CType(0,Byte)
            Me.columnRouterMACAddress.DefaultValue = CType(0,Byte)
            Me.columnSystemName.DefaultValue = CType("",String)
            Me.columnSystemName.MaxLength = 255
            Me.columnModelEnum.DefaultValue = CType(0,UInteger)
            Me.columnDescription.DefaultValue = CType("",String)
            Me.columnDescription.MaxLength = 255
            Me.columnBACoid.DefaultValue = CType("",String)
            Me.columnBACoid.MaxLength = 50
            Me.columnActivateAfterTransfer.DefaultValue = CType(true,Boolean)
            Me.columnEnableLogicWhenActivated.DefaultValue = CType(false,Boolean)
            Me.columnLoadActionString.DefaultValue = CType("",String)
            Me.columnOrig_InstNumber.DefaultValue = CType(0,ULong)
            Me.columnDownloadStatus.DefaultValue = CType("",String)
            Me.columnDownloadStatus.MaxLength = 255
            Me.columnForceBootDownload.DefaultValue = CType(false,Boolean)
            Me.columnForceMainDownload.DefaultValue = CType(false,Boolean)
            Me.columnDownloadStartTime.DefaultValue = CType(columnDownloadStartTime_defaultValue,Date)
            Me.columnDownloadEndTime.DefaultValue = CType(columnDownloadEndTime_defaultValue,Date)
            Me.columnTransferType.DefaultValue = CType(255,Byte)
            Me.columnACSToDownload.DefaultValue = CType(0,Byte)
            Me.columnDMCToDownload.DefaultValue = CType(0,Byte)
            Me.columnBootDownloadLocked.DefaultValue = CType(true,Boolean)
            Me.columnMainDownloadLocked.DefaultValue = CType(true,Boolean)
            Me.columnOrig_DHCPEnabled.DefaultValue = CType(false,Boolean)
            Me.columnOrig_IPAddress.DefaultValue = CType("",String)
            Me.columnOrig_IPMask.DefaultValue = CType("",String)
            Me.columnOrig_IPRouter.DefaultValue = CType("",String)
            Me.columnInstanceNumberUpdated.DefaultValue = CType(false,Boolean)
            Me.columnDHCPEnabledUpdated.DefaultValue = CType(false,Boolean)
            Me.columnControllerInfoRetrieved.DefaultValue = CType(false,Boolean)
            Me.columnCmdAction.DefaultValue = CType(0,Integer)
            Me.columnStatusCode.DefaultValue = CType(0,UShort)
            Me.columnAttempt.DefaultValue = CType(1,Integer)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function NewDeviceListRow() As DeviceListRow
            Return CType(Me.NewRow,DeviceListRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New DeviceListRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(DeviceListRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent DeviceListRowChanged(Me, New DeviceListRowChangeEvent(CType(e.Row,DeviceListRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent DeviceListRowChanging(Me, New DeviceListRowChangeEvent(CType(e.Row,DeviceListRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent DeviceListRowDeleted(Me, New DeviceListRowChangeEvent(CType(e.Row,DeviceListRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent DeviceListRowDeleting(Me, New DeviceListRowChangeEvent(CType(e.Row,DeviceListRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub RemoveDeviceListRow(ByVal row As DeviceListRow)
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
            attribute2.FixedValue = "DeviceListDataTable"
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
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class DeviceCAFParamDataTable
        Inherits Global.System.Data.TypedTableBase(Of DeviceCAFParamRow)
        
        Private columnControllerNumber As Global.System.Data.DataColumn
        
        Private columnIndex As Global.System.Data.DataColumn
        
        Private columnObjectReference As Global.System.Data.DataColumn
        
        Private columnObjectValue As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "DeviceCAFParam"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ControllerNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnControllerNumber
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property IndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ObjectReferenceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectReference
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ObjectValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectValue
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As DeviceCAFParamRow
            Get
                Return CType(Me.Rows(index),DeviceCAFParamRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DeviceCAFParamRowChanging As DeviceCAFParamRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DeviceCAFParamRowChanged As DeviceCAFParamRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DeviceCAFParamRowDeleting As DeviceCAFParamRowChangeEventHandler
        
    End Class
    
End Class
