Partial Module ModCAF

    ''' <summary>
    ''' Starts the lookup of standard component names. No source of the names (an enum set of the
    ''' dictionary) is named anywhere, so the table starts empty and unknown ids get the marker text.
    ''' </summary>
    Private Sub Fill_StandardComponentNames()
        mcolStandardComponentNames = New Dictionary(Of Integer, String)
    End Sub

End Module
