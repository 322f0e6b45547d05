Partial Class FrmDeviceList
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private _idle As Boolean = False
    Private m_ShowDeviceInfo As Boolean = False
    Private mintCellPaint_ProcessedRowIndex As Integer = 0
    Private mintPopupCellIndex As Integer = -1
    Private m_DisabledCellStyle As New DataGridViewCellStyle With {.BackColor = ModPublicConst.COLOR_DGV_CELL_DISABLED, .ForeColor = Color.Black}
    Private m_EditableCellStyle As New DataGridViewCellStyle With {.BackColor = Color.White, .ForeColor = Color.Black}

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
