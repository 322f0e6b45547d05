''' <summary>
''' The tab change details a SelectedTabPageChangeEventHandler receives.
''' </summary>
Public Class TabPageChangeEventArgs
    Inherits EventArgs
End Class
