''' <summary>
''' Handlers of this shape receive the sender and a TabPageChangeEventArgs.
''' </summary>
Public Delegate Sub SelectedTabPageChangeEventHandler(sender As Object,  e As TabPageChangeEventArgs)
