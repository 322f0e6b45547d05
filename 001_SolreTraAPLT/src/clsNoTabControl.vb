''' <summary>
''' A TabControl whose tab strip can be hidden (HideTabButton): the wizard and the preference form
''' then choose its pages in code.
''' </summary>
Public Class clsNoTabControl
    Inherits TabControl

    Private Const TCM_ADJUSTRECT As Integer = &H1328
    Private _hideTabButton As Boolean

    Public Property HideTabButton As Boolean
        Get
            Return _hideTabButton
        End Get
        Set(value As Boolean)
            _hideTabButton = value
            If value AndAlso Not Me.DesignMode Then
                ' Where the window message below never comes (Mono), a one-pixel strip is all that shows.
                Me.Appearance = TabAppearance.FlatButtons
                Me.SizeMode = TabSizeMode.Fixed
                Me.ItemSize = New Size(0, 1)
            End If
            Me.RecreateHandle()
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = TCM_ADJUSTRECT AndAlso _hideTabButton AndAlso Not Me.DesignMode Then
            m.Result = New IntPtr(1)
            Return
        End If
        MyBase.WndProc(m)
    End Sub
End Class
