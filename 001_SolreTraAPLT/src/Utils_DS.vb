' Gives the DeviceListRow type of the Utils_DS data set typed access to its cells, and every read
' or write goes through the row's tableDeviceList column objects and the base DataRow indexer.
' Each typed property checks its cell for DBNull and returns a fixed fallback in that case;
' otherwise it converts the stored object with CType, and its setter writes the value straight
' into the cell. The paired Is...Null functions and Set...Null subs let callers test for DBNull
' and store it, which the getters' fallbacks would otherwise hide. All state lives in the row
' itself, so every change made here follows the normal DataRow rules for RowState, column-change
' events and column constraints.
Option Strict Off
Option Explicit On

Partial Public Class Utils_DS
    Inherits Global.System.Data.DataSet

    Partial Public Class DeviceListRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' Orig_DHCPEnabled maps a DBNull cell to False, so a stored False and an unset cell read
        ''' the same through this property. Callers that need to tell them apart must test the
        ''' matching Is...Null function before reading.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property Orig_DHCPEnabled() As Boolean
            Get
                ' The null test has to come before the conversion, because CType of DBNull to
                ' Boolean throws InvalidCastException. Without it, every row whose cell was never
                ' filled would fail on read.
                If Me.IsOrig_DHCPEnabledNull() Then
                    ' False is only returned, never written back, so the cell stays DBNull until
                    ' the setter runs.
                    Return False
                Else
                    ' The indexer hands back the boxed cell value, and CType converts it to
                    ' Boolean at run time.
                    Return CType(Me(Me.tableDeviceList.Orig_DHCPEnabledColumn), Boolean)
                End If
            End Get
            Set(ByVal value As Boolean)
                ' Assigning through the DataRow indexer marks an Unchanged row as Modified and
                ' raises the table's column-change events. This setter only accepts a Boolean, so
                ' clearing the cell means assigning Convert.DBNull, as the Set...Null subs in this
                ' class do.
                Me(Me.tableDeviceList.Orig_DHCPEnabledColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Orig_IPAddress follows the same read pattern with a String fallback. An unset cell and a
        ''' cell holding an empty string both read back as an empty string, so the Is...Null check
        ''' is the only way to see whether a value was ever stored.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property Orig_IPAddress() As String
            Get
                ' This check comes first because converting DBNull to String with CType throws
                ' InvalidCastException rather than giving an empty string.
                If Me.IsOrig_IPAddressNull() Then
                    Return ""
                Else
                    ' Any stored text is converted to String and returned as it is, with no
                    ' trimming or format check.
                    Return CType(Me(Me.tableDeviceList.Orig_IPAddressColumn), String)
                End If
            End Get
            Set(ByVal value As String)
                ' The text is stored as given; nothing here checks that it has the form of an
                ' address.
                Me(Me.tableDeviceList.Orig_IPAddressColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Orig_IPMask behaves like Orig_IPAddress: a DBNull cell reads as an empty string, stored
        ''' text comes back as it is, and writes go straight into this row's Orig_IPMask cell.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property Orig_IPMask() As String
            Get
                ' Without this guard, the String conversion of DBNull would throw on any row whose
                ' Orig_IPMask cell was never filled in.
                If Me.IsOrig_IPMaskNull() Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.Orig_IPMaskColumn), String)
                End If
            End Get
            Set(ByVal value As String)
                ' Writing here changes only Orig_IPMaskColumn; the plain IPMask column tested by
                ' IsIPMaskNull is a separate cell.
                Me(Me.tableDeviceList.Orig_IPMaskColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Orig_IPRouter reads and writes its own column with the same null-to-empty-string rule as
        ''' the other Orig_ text properties.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property Orig_IPRouter() As String
            Get
                ' The guard must come first for the same reason as in the other text getters:
                ' converting DBNull to String throws.
                If Me.IsOrig_IPRouterNull() Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDeviceList.Orig_IPRouterColumn), String)
                End If
            End Get
            Set(ByVal value As String)
                ' Like every setter here, this assignment is subject to the column's constraints.
                ' For example, if the column has a MaxLength, a longer string is rejected with an
                ' ArgumentException instead of being stored.
                Me(Me.tableDeviceList.Orig_IPRouterColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' InstanceNumberUpdated reads as False while its cell is DBNull, so a newly added row that
        ''' never had this cell set reports False without any initialisation step.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property InstanceNumberUpdated() As Boolean
            Get
                If Me.IsInstanceNumberUpdatedNull() Then
                    Return False
                Else
                    ' A non-null cell is converted with CType, so whatever convertible value was
                    ' stored decides the result.
                    Return CType(Me(Me.tableDeviceList.InstanceNumberUpdatedColumn), Boolean)
                End If
            End Get
            Set(ByVal value As Boolean)
                ' Setting False stores a real False. The cell is then no longer null, even though
                ' the getter returns the same result as it does for an empty cell.
                Me(Me.tableDeviceList.InstanceNumberUpdatedColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' DHCPEnabledUpdated uses the same rule: DBNull reads as False, and it only reads True
        ''' after True has been written to the cell.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property DHCPEnabledUpdated() As Boolean
            Get
                If Me.IsDHCPEnabledUpdatedNull() Then
                    Return False
                Else
                    Return CType(Me(Me.tableDeviceList.DHCPEnabledUpdatedColumn), Boolean)
                End If
            End Get
            Set(ByVal value As Boolean)
                ' The write goes to DHCPEnabledUpdatedColumn only; the DHCPEnabled and
                ' Orig_DHCPEnabled cells keep their own values.
                Me(Me.tableDeviceList.DHCPEnabledUpdatedColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' ControllerInfoRetrieved also falls back to False when unset, so code that reads it
        ''' before any assignment sees False rather than an error.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property ControllerInfoRetrieved() As Boolean
            Get
                If Me.IsControllerInfoRetrievedNull() Then
                    Return False
                Else
                    Return CType(Me(Me.tableDeviceList.ControllerInfoRetrievedColumn), Boolean)
                End If
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableDeviceList.ControllerInfoRetrievedColumn) = value
            End Set
        End Property


        ''' <summary>
        ''' ObjectReference returns the stored object without any conversion, so the caller has to
        ''' cast it to whatever type it expects. A DBNull cell reads as Nothing instead of
        ''' DBNull.Value.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property ObjectReference() As Object
            Get
                If Me.IsObjectReferenceNull() Then
                    Return Nothing
                Else
                    ' Unlike the other getters, there is no CType here: the boxed object is
                    ' returned exactly as the indexer gives it.
                    Return Me(Me.tableDeviceList.ObjectReferenceColumn)
                End If
            End Get
            Set(ByVal value As Object)
                ' Any object can be passed in; the column's data type decides whether the
                ' assignment is accepted or throws.
                Me(Me.tableDeviceList.ObjectReferenceColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' CmdAction maps an unset cell to 0, so 0 is returned both for a stored 0 and for an empty
        ''' cell. Use IsCmdActionNull when that difference matters.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
         Public Property CmdAction() As Integer
            Get
                If Me.IsCmdActionNull() Then
                    Return 0
                Else
                    ' CType converts the boxed value to Integer at run time, and a stored number
                    ' outside the Integer range would throw OverflowException.
                    Return CType(Me(Me.tableDeviceList.CmdActionColumn), Integer)
                End If
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableDeviceList.CmdActionColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' StatusCode is an unsigned 16-bit value with a range of 0 to 65535, and an unset cell
        ''' reads as 0.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Property StatusCode() As UShort
            Get
                If Me.IsStatusCodeNull() Then
                    Return 0
                Else
                    ' CType to UShort throws OverflowException for a stored number outside 0 to
                    ' 65535, such as -1 or 70000, rather than wrapping it into range.
                    Return CType(Me(Me.tableDeviceList.StatusCodeColumn), UShort)
                End If
            End Get
            Set(ByVal value As UShort)
                ' The parameter type already limits callers to 0 through 65535, so a value written
                ' through this setter always reads back without overflow.
                Me(Me.tableDeviceList.StatusCodeColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Attempt is the only property in this class whose unset fallback is not False, 0, an
        ''' empty string or Nothing: DBNull reads as 1. Traced through: on a row with no value,
        ''' Attempt = Attempt + 1 reads 1 and stores 2. Once the cell is reset to DBNull, it reads
        ''' as 1 again.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
         Public Property Attempt() As Integer
            Get
                If Me.IsAttemptNull() Then
                    ' The 1 is only returned, not stored, so the cell stays DBNull until the
                    ' setter writes a value.
                    Return 1
                Else
                    Return CType(Me(Me.tableDeviceList.AttemptColumn), Integer)
                End If
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableDeviceList.AttemptColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' IsRowIndexNull passes RowIndexColumn to DataRow.IsNull, which returns True only when the
        ''' cell holds DBNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsRowIndexNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.RowIndexColumn)
        End Function

        ''' <summary>
        ''' SetRowIndexNull clears the cell by assigning Convert.DBNull. If the column does not
        ''' allow nulls, the assignment throws NoNullAllowedException instead.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetRowIndexNull()
            Me(Me.tableDeviceList.RowIndexColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsSelectedNull tests SelectedColumn. A value assigned just before this call already
        ''' counts as not null, even before AcceptChanges.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsSelectedNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.SelectedColumn)
        End Function

        ''' <summary>
        ''' For a row that was Unchanged, the value overwritten here stays reachable through the
        ''' Original row version until AcceptChanges is called.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetSelectedNull()
            Me(Me.tableDeviceList.SelectedColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsDiscoveredNull returns False for any stored value, False included; only DBNull makes
        ''' it True.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDiscoveredNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DiscoveredColumn)
        End Function

        ''' <summary>
        ''' Clearing DiscoveredColumn is a normal write, so it raises the same column-change events
        ''' as assigning a value.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDiscoveredNull()
            Me(Me.tableDeviceList.DiscoveredColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsDeviceNameNull separates a DeviceName cell that was never set from one holding a
        ''' value, which a plain read of the cell cannot show at a glance.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDeviceNameNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DeviceNameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDeviceNameNull()
            ' After this call, reading DeviceNameColumn through the indexer returns DBNull.Value,
            ' not Nothing.
            Me(Me.tableDeviceList.DeviceNameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsModelNameNull checks ModelNameColumn only; it says nothing about the ModelEnum cell of
        ''' the same row.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsModelNameNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ModelNameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetModelNameNull()
            Me(Me.tableDeviceList.ModelNameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsMainCodeVersionNull and IsBootCodeVersionNull test two independent cells, so either
        ''' can be null while the other holds a value.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsMainCodeVersionNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.MainCodeVersionColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetMainCodeVersionNull()
            ' This clears only MainCodeVersionColumn; BootCodeVersionColumn is left as it was.
            Me(Me.tableDeviceList.MainCodeVersionColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsBootCodeVersionNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.BootCodeVersionColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetBootCodeVersionNull()
            Me(Me.tableDeviceList.BootCodeVersionColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsMACAddressNull tests MACAddressColumn; the RouterMACAddress cell is a different column
        ''' with its own null check further down.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsMACAddressNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.MACAddressColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetMACAddressNull()
            Me(Me.tableDeviceList.MACAddressColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsInstanceNumberNull checks the InstanceNumber cell itself. The InstanceNumberUpdated
        ''' flag and the Orig_InstNumber cell are tracked in separate columns.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsInstanceNumberNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.InstanceNumberColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetInstanceNumberNull()
            Me(Me.tableDeviceList.InstanceNumberColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsDHCPEnabledNull tests the plain DHCPEnabled cell, not Orig_DHCPEnabled, whose getter
        ''' does its own null check before returning False.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDHCPEnabledNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DHCPEnabledColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDHCPEnabledNull()
            ' This clears the plain DHCPEnabled cell only; Orig_DHCPEnabled and DHCPEnabledUpdated
            ' keep their values.
            Me(Me.tableDeviceList.DHCPEnabledColumn) = Global.System.Convert.DBNull
        End Sub


        ''' <summary>
        ''' IsIPAddressNull checks the plain IPAddress cell. The Orig_IPAddress property reads a
        ''' different column and never consults this one.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsIPAddressNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.IPAddressColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetIPAddressNull()
            Me(Me.tableDeviceList.IPAddressColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsIPMaskNull tests IPMaskColumn, which is distinct from the Orig_IPMask cell written by
        ''' the Orig_IPMask setter.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsIPMaskNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.IPMaskColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetIPMaskNull()
            Me(Me.tableDeviceList.IPMaskColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsIPRouterNull works on IPRouterColumn alone, in the same way as the address and mask
        ''' checks above it.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsIPRouterNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.IPRouterColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetIPRouterNull()
            Me(Me.tableDeviceList.IPRouterColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsCAFfilenameNull tests whether the CAFfilename cell holds a value; an empty string
        ''' stored there is not DBNull, so it reports False.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsCAFfilenameNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.CAFfilenameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetCAFfilenameNull()
            Me(Me.tableDeviceList.CAFfilenameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsParamsTemplateNull follows the same rule: True only for DBNull, never for a stored
        ''' empty value.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsParamsTemplateNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ParamsTemplateColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
             Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetParamsTemplateNull()
            Me(Me.tableDeviceList.ParamsTemplateColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsStatusNull checks StatusColumn. The numeric StatusCode property reads a separate
        ''' column and falls back to 0 on its own.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsStatusNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.StatusColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetStatusNull()
            Me(Me.tableDeviceList.StatusColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsComputerNameNull reports on ComputerNameColumn; it is unrelated to the SystemName cell
        ''' checked further down.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsComputerNameNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ComputerNameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetComputerNameNull()
            Me(Me.tableDeviceList.ComputerNameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsProcessStatusNull is independent of IsStatusNull and IsDownloadStatusNull, because
        ''' each tests its own column.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsProcessStatusNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ProcessStatusColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetProcessStatusNull()
            Me(Me.tableDeviceList.ProcessStatusColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsLoadActionDisplayNull and IsLoadActionStringNull check two separate cells, so one
        ''' being null says nothing about the other.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsLoadActionDisplayNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.LoadActionDisplayColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetLoadActionDisplayNull()
            Me(Me.tableDeviceList.LoadActionDisplayColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsACSVersionNull and IsDMCSVersionNull test two independent version cells, each only for
        ''' DBNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsACSVersionNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ACSVersionColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetACSVersionNull()
            Me(Me.tableDeviceList.ACSVersionColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDMCSVersionNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DMCSVersionColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDMCSVersionNull()
            Me(Me.tableDeviceList.DMCSVersionColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsRouterMACAddressNull tests RouterMACAddressColumn, which is separate from
        ''' MACAddressColumn.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsRouterMACAddressNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.RouterMACAddressColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetRouterMACAddressNull()
            Me(Me.tableDeviceList.RouterMACAddressColumn) = Global.System.Convert.DBNull
        End Sub


        ''' <summary>
        ''' IsSystemNameNull checks SystemNameColumn alone.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsSystemNameNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.SystemNameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetSystemNameNull()
            Me(Me.tableDeviceList.SystemNameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsModelEnumNull tests ModelEnumColumn, which can hold a value while ModelName is null,
        ''' or the reverse.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsModelEnumNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ModelEnumColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetModelEnumNull()
            Me(Me.tableDeviceList.ModelEnumColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsDescriptionNull is True only when the Description cell holds DBNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DescriptionColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDescriptionNull()
            Me(Me.tableDeviceList.DescriptionColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsBACoidNull checks BACoidColumn for DBNull; it does not inspect what a stored value
        ''' contains.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsBACoidNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.BACoidColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetBACoidNull()
            Me(Me.tableDeviceList.BACoidColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsActivateAfterTransferNull lets a caller see that this cell was never set, which a read
        ''' that treats DBNull as False would hide.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsActivateAfterTransferNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ActivateAfterTransferColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetActivateAfterTransferNull()
            Me(Me.tableDeviceList.ActivateAfterTransferColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsEnableLogicWhenActivatedNull checks its cell on its own, apart from
        ''' ActivateAfterTransferColumn.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsEnableLogicWhenActivatedNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.EnableLogicWhenActivatedColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetEnableLogicWhenActivatedNull()
            Me(Me.tableDeviceList.EnableLogicWhenActivatedColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsLoadActionStringNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.LoadActionStringColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetLoadActionStringNull()
            Me(Me.tableDeviceList.LoadActionStringColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsOrig_InstNumberNull tests Orig_InstNumberColumn, which is separate from
        ''' InstanceNumberColumn and its own null check.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
         Public Function IsOrig_InstNumberNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.Orig_InstNumberColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
         Public Sub SetOrig_InstNumberNull()
            ' This resets only the Orig_InstNumber cell, and InstanceNumber keeps whatever it
            ' holds.
            Me(Me.tableDeviceList.Orig_InstNumberColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsDownloadStatusNull checks DownloadStatusColumn, which is distinct from both Status and
        ''' ProcessStatus.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDownloadStatusNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DownloadStatusColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDownloadStatusNull()
            Me(Me.tableDeviceList.DownloadStatusColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsForceBootDownloadNull and IsForceMainDownloadNull test two separate cells, so each can
        ''' be cleared or set without touching the other.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsForceBootDownloadNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ForceBootDownloadColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetForceBootDownloadNull()
            Me(Me.tableDeviceList.ForceBootDownloadColumn) = Global.System.Convert.DBNull
        End Sub


        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsForceMainDownloadNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.ForceMainDownloadColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetForceMainDownloadNull()
            Me(Me.tableDeviceList.ForceMainDownloadColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsDownloadStartTimeNull and IsDownloadEndTimeNull are tested separately, so a row can
        ''' have a start time while its end time is still DBNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDownloadStartTimeNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DownloadStartTimeColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDownloadStartTimeNull()
            ' Clearing the start time leaves DownloadEndTimeColumn untouched, so the two cells can
            ' end up with a later end time and no start time.
            Me(Me.tableDeviceList.DownloadStartTimeColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsDownloadEndTimeNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.DownloadEndTimeColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetDownloadEndTimeNull()
            Me(Me.tableDeviceList.DownloadEndTimeColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' IsTransferTypeNull reports whether TransferTypeColumn holds DBNull, using the same
        ''' DataRow.IsNull check as every other Is...Null function here.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Function IsTransferTypeNull() As Boolean
            Return Me.IsNull(Me.tableDeviceList.TransferTypeColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")> _
        Public Sub SetTransferTypeNull()
            ' SetTransferTypeNull is subject to the same AllowDBNull rule as the other Set...Null
            ' subs: if the column forbids nulls, it throws instead of clearing the cell.
            Me(Me.tableDeviceList.TransferTypeColumn) = Global.System.Convert.DBNull
        End Sub


    End Class

End Class
