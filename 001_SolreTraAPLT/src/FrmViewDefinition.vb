' Declares the fields of a Windows Forms form: toolbar buttons, menu items, timers, text boxes, a
' combo box, grid columns, open and save file dialogs, a tooltip and an error provider. It also
' holds state for one selected row from each of two typed tables. Because the class is partial,
' every part of it shares these fields. Each control is declared WithEvents, so methods can
' subscribe to its events with Handles clauses. No behavior runs here.
Imports SolreTra.APLT.RefData_DS
Imports SolreTra.Garvevex.AsList
Imports SolreTra.Garvevex.BasicServices
Imports SolreTra.Garvevex.PresentationModel
Imports SolreTra.Tools.Garvevex.Classes
Imports SolreTra.Tools.Garvevex.DataTypes
Imports SolreTra.Tools.Garvevex.Objects
Imports SolreTra.Tools.Translations.Translate
Imports SolreTra.Tools.Useful

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmViewDefinition
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tmrSetViewFocus As Timer
    Friend WithEvents tsbViewCol_Edit As ToolStripButton
    Friend WithEvents tsbViewCOl_Cancel As ToolStripButton
    Friend WithEvents tsbViewCol_Save As ToolStripButton
    Friend WithEvents tssViewCol_Sep2 As ToolStripSeparator
    Friend WithEvents tsbViewCol_Refresh As ToolStripButton
    Friend WithEvents tmrSetViewColFocus As Timer
    Friend WithEvents lblViewCol_AttributeName As Label
    Friend WithEvents txtViewCol_AttributeName As TextBox
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents cmbViewCol_PropertyID As ComboBox
    Friend WithEvents txtViewCol_DataType As TextBox
    Friend WithEvents IDDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents NameDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents ErrorProvider As ErrorProvider
    Friend WithEvents btnAttributeName_Browse As Button
    Friend WithEvents tsdViewCol_Export As ToolStripDropDownButton
    Friend WithEvents tsmViewCol_ExportAttrTemplateMAP As ToolStripMenuItem
    Friend WithEvents SaveFileDialog As SaveFileDialog
    Friend WithEvents txtViewCol_PropertyID As TextBox
    Friend WithEvents txtViewCol_PropertyEnumSet_ID As TextBox
    Friend WithEvents tsbView_Export As ToolStripButton
    Friend WithEvents OpenFileDialog As OpenFileDialog
    Friend WithEvents tsbView_Import As ToolStripButton
    Friend WithEvents tssView_Sep2 As ToolStripSeparator
    Friend WithEvents TsbView_ImpCCTAttrTemplate As ToolStripButton
    ''' <summary>
    ''' The trailing 1 keeps this name distinct from IDDataGridViewTextBoxColumn, since field names
    ''' in one class must differ, and Visual Basic compares them without regard to case.
    ''' </summary>
    Friend WithEvents IDDataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents ViewIDDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DisplayLabelDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents AttributeName As DataGridViewTextBoxColumn
    Friend WithEvents ObjectReferenceDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvViewCol_PropertyDisplayName As DataGridViewTextBoxColumn
    Friend WithEvents PropertyIDDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvViewCol_DataType As DataGridViewTextBoxColumn
    Friend WithEvents DefaultValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents SortOrderDataGridViewTextBoxColumn As DataGridViewTextBoxColumn

#Region " Data Members... "

    ''' <summary>
    ''' Holding this text in one constant means every use of it changes together if the value is
    ''' edited.
    ''' </summary>
    Private Const TRANSLATE_CONTEXT As String = "ViewDefinition"

    ''' <summary>
    ''' Typed row from the tView table, Nothing until assigned. The flag below it records whether
    ''' this row is a new row.
    ''' </summary>
    Private mdrSelectedViewGridRow As RefData_DS.tViewRow
    Private mblnIsViewNewRow As Boolean

    ''' <summary>
    ''' Same pairing as above, but for a row of the vViewColumn table, so the view selection and the
    ''' column selection are tracked separately.
    ''' </summary>
    Private mdrSelectedViewColGridRow As RefData_DS.vViewColumnRow
    Private mblnIsViewColNewRow As Boolean

#End Region

#Region " Public properties... "
    ''' <summary>
    ''' Auto-implemented, so it starts as False and changes only when code assigns it. Because it is
    ''' Public, code outside the form can read or set it.
    ''' </summary>
    Public Property IsViewDefinitionChanged As Boolean
#End Region

End Class
