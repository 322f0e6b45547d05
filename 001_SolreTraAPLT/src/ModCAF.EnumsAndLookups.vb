' Declares enumerations for tree-view icons, object property ids and parameter categories, plus
' two lookups over integer ids. Get_StandardComponentName reads a module-level collection that it
' fills on first use. GetObjectType_ID translates a short object-type code into a fixed number.
' Both log failures through ErrHnd and return a fallback value instead of throwing.
Partial Module ModCAF
#Region "ENUMS"

    Enum TV_Icons As Integer
        FolderClosed
        FolderOpen
        AV
        BV
        MV
        Root
    End Enum

    Enum ObjPropIds As Integer
        Description = 28
        Units = 117
        StatesText = 931
        Name = 2390
        DefaultValue = 3113
        AttributeID = 3365
        StandardName = 3670
    End Enum

    Enum ParameterCategories
        Unknown = 0
        OutputControl = 9
        SetPoint_Miscellaneous = 12
        StateGeneration = 13
    End Enum
#End Region
#Region "PRIVATE"
#End Region

#Region "Colors"
    Friend Function Get_StandardComponentName(ByVal EnumId As Integer) As String
        Dim retVal As String
        Try
            ' The collection is filled lazily on the first call, and later calls reuse it.
            If mcolStandardComponentNames Is Nothing Then
                Fill_StandardComponentNames()
            End If
            If mcolStandardComponentNames.ContainsKey(EnumId) Then
                retVal = mcolStandardComponentNames(EnumId)
            Else
                ' An unknown id returns this marker text rather than throwing, and the error path
                ' returns "ERROR", so callers get a string back in every case.
                retVal = "!!!!!! EnumId doesn't exist !!!!!"
            End If
        Catch ex As Exception
            retVal = "ERROR"
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return retVal
    End Function

    Friend Function GetObjectType_ID(ByVal objectTypeName As String) As Integer
        Dim rtnValue As Integer = -1
        Try
            ' Input is upper-cased and trimmed, so " bv " matches "BV" and returns 5. Any unlisted
            ' code keeps -1, and a Nothing argument throws into the handler, which also returns
            ' -1.
            objectTypeName = objectTypeName.ToUpper.Trim
            Select Case objectTypeName
                Case "AI" : rtnValue = 0
                Case "AO" : rtnValue = 1
                Case "AV" : rtnValue = 2
                Case "BI" : rtnValue = 3
                Case "BO" : rtnValue = 4
                Case "BV" : rtnValue = 5
                Case "MV" : rtnValue = 19
            End Select
        Catch ex As Exception
            rtnValue = -1
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return rtnValue
    End Function
#End Region

End Module
