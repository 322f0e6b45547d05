Option Strict Off
Option Explicit On

Partial Public Class Utils_DS
  Inherits Global.System.Data.DataSet
  
  Partial Public Class DeviceCAFParamDataTable
    Inherits Global.System.Data.TypedTableBase(Of DeviceCAFParamRow)
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Event DeviceCAFParamRowDeleted As DeviceCAFParamRowChangeEventHandler
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overloads Sub AddDeviceCAFParamRow(ByVal row As DeviceCAFParamRow)
      Me.Rows.Add(row)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overloads Function AddDeviceCAFParamRow(ByVal ControllerNumber As UInteger, ByVal Index As Integer, ByVal ObjectReference As String, ByVal ObjectValue As String) As DeviceCAFParamRow
      Dim rowDeviceCAFParamRow As DeviceCAFParamRow = CType(Me.NewRow,DeviceCAFParamRow)
      Dim columnValuesArray() As Object = New Object() {ControllerNumber, Index, ObjectReference, ObjectValue}
      rowDeviceCAFParamRow.ItemArray = columnValuesArray
      Me.Rows.Add(rowDeviceCAFParamRow)
      Return rowDeviceCAFParamRow
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataTable
      Dim cln As DeviceCAFParamDataTable = CType(MyBase.Clone,DeviceCAFParamDataTable)
      cln.InitVars
      Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
      Return New DeviceCAFParamDataTable()
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Sub InitVars()
      Me.columnControllerNumber = MyBase.Columns("ControllerNumber")
      Me.columnIndex = MyBase.Columns("Index")
      Me.columnObjectReference = MyBase.Columns("ObjectReference")
      Me.columnObjectValue = MyBase.Columns("ObjectValue")
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitClass()
      Me.columnControllerNumber = New Global.System.Data.DataColumn("ControllerNumber", GetType(UInteger), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnControllerNumber)
      Me.columnIndex = New Global.System.Data.DataColumn("Index", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnIndex)
      Me.columnObjectReference = New Global.System.Data.DataColumn("ObjectReference", GetType(String), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnObjectReference)
      Me.columnObjectValue = New Global.System.Data.DataColumn("ObjectValue", GetType(String), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnObjectValue)
      Me.columnControllerNumber.DefaultValue = CType(0,UInteger)
      Me.columnIndex.DefaultValue = CType(0,Integer)
      Me.columnObjectReference.DefaultValue = CType("",String)
      Me.columnObjectReference.MaxLength = 255
      Me.columnObjectValue.DefaultValue = CType("",String)
      Me.columnObjectValue.MaxLength = 50
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Function NewDeviceCAFParamRow() As DeviceCAFParamRow
      Return CType(Me.NewRow,DeviceCAFParamRow)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
      Return New DeviceCAFParamRow(builder)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function GetRowType() As Global.System.Type
      Return GetType(DeviceCAFParamRow)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowChanged(e)
      If (Not (Me.DeviceCAFParamRowChangedEvent) Is Nothing) Then
        RaiseEvent DeviceCAFParamRowChanged(Me, New DeviceCAFParamRowChangeEvent(CType(e.Row,DeviceCAFParamRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowChanging(e)
      If (Not (Me.DeviceCAFParamRowChangingEvent) Is Nothing) Then
        RaiseEvent DeviceCAFParamRowChanging(Me, New DeviceCAFParamRowChangeEvent(CType(e.Row,DeviceCAFParamRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowDeleted(e)
      If (Not (Me.DeviceCAFParamRowDeletedEvent) Is Nothing) Then
        RaiseEvent DeviceCAFParamRowDeleted(Me, New DeviceCAFParamRowChangeEvent(CType(e.Row,DeviceCAFParamRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowDeleting(e)
      If (Not (Me.DeviceCAFParamRowDeletingEvent) Is Nothing) Then
        RaiseEvent DeviceCAFParamRowDeleting(Me, New DeviceCAFParamRowChangeEvent(CType(e.Row,DeviceCAFParamRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub RemoveDeviceCAFParamRow(ByVal row As DeviceCAFParamRow)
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
      attribute2.FixedValue = "DeviceCAFParamDataTable"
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
  Partial Public Class ObjectAttributeDataTable
    Inherits Global.System.Data.TypedTableBase(Of ObjectAttributeRow)
    
    Private columnID As Global.System.Data.DataColumn
    
    Private columnDescription As Global.System.Data.DataColumn
    
    Private columnDataType As Global.System.Data.DataColumn
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub New()
      MyBase.New
      Me.TableName = "ObjectAttribute"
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
    Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
      Get
        Return Me.columnID
      End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public ReadOnly Property DescriptionColumn() As Global.System.Data.DataColumn
      Get
        Return Me.columnDescription
      End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public ReadOnly Property DataTypeColumn() As Global.System.Data.DataColumn
      Get
        Return Me.columnDataType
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
    Public Default ReadOnly Property Item(ByVal index As Integer) As ObjectAttributeRow
      Get
        Return CType(Me.Rows(index),ObjectAttributeRow)
      End Get
    End Property
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Event ObjectAttributeRowChanging As ObjectAttributeRowChangeEventHandler
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Event ObjectAttributeRowChanged As ObjectAttributeRowChangeEventHandler
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Event ObjectAttributeRowDeleting As ObjectAttributeRowChangeEventHandler
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Event ObjectAttributeRowDeleted As ObjectAttributeRowChangeEventHandler
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overloads Sub AddObjectAttributeRow(ByVal row As ObjectAttributeRow)
      Me.Rows.Add(row)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overloads Function AddObjectAttributeRow(ByVal ID As Integer, ByVal Description As String, ByVal DataType As String) As ObjectAttributeRow
      Dim rowObjectAttributeRow As ObjectAttributeRow = CType(Me.NewRow,ObjectAttributeRow)
      Dim columnValuesArray() As Object = New Object() {ID, Description, DataType}
      rowObjectAttributeRow.ItemArray = columnValuesArray
      Me.Rows.Add(rowObjectAttributeRow)
      Return rowObjectAttributeRow
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataTable
      Dim cln As ObjectAttributeDataTable = CType(MyBase.Clone,ObjectAttributeDataTable)
      cln.InitVars
      Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
      Return New ObjectAttributeDataTable()
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Sub InitVars()
      Me.columnID = MyBase.Columns("ID")
      Me.columnDescription = MyBase.Columns("Description")
      Me.columnDataType = MyBase.Columns("DataType")
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitClass()
      Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnID)
      Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnDescription)
      Me.columnDataType = New Global.System.Data.DataColumn("DataType", GetType(String), Nothing, Global.System.Data.MappingType.Element)
      MyBase.Columns.Add(Me.columnDataType)
      Me.columnID.DefaultValue = CType(0,Integer)
      Me.columnDescription.DefaultValue = CType("",String)
      Me.columnDescription.MaxLength = 50
      Me.columnDataType.DefaultValue = CType("",String)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Function NewObjectAttributeRow() As ObjectAttributeRow
      Return CType(Me.NewRow,ObjectAttributeRow)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
      Return New ObjectAttributeRow(builder)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function GetRowType() As Global.System.Type
      Return GetType(ObjectAttributeRow)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowChanged(e)
      If (Not (Me.ObjectAttributeRowChangedEvent) Is Nothing) Then
        RaiseEvent ObjectAttributeRowChanged(Me, New ObjectAttributeRowChangeEvent(CType(e.Row,ObjectAttributeRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowChanging(e)
      If (Not (Me.ObjectAttributeRowChangingEvent) Is Nothing) Then
        RaiseEvent ObjectAttributeRowChanging(Me, New ObjectAttributeRowChangeEvent(CType(e.Row,ObjectAttributeRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowDeleted(e)
      If (Not (Me.ObjectAttributeRowDeletedEvent) Is Nothing) Then
        RaiseEvent ObjectAttributeRowDeleted(Me, New ObjectAttributeRowChangeEvent(CType(e.Row,ObjectAttributeRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
      MyBase.OnRowDeleting(e)
      If (Not (Me.ObjectAttributeRowDeletingEvent) Is Nothing) Then
        RaiseEvent ObjectAttributeRowDeleting(Me, New ObjectAttributeRowChangeEvent(CType(e.Row,ObjectAttributeRow), e.Action))
      End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub RemoveObjectAttributeRow(ByVal row As ObjectAttributeRow)
      Me.Rows.Remove(row)
    End Sub
    
  End Class
  
End Class
