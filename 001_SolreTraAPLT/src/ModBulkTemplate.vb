' Writes a table of view columns to a JSON file as a bulk template. Each row becomes a
' BulkTemplatePoint, and the points are wrapped in a BulkTemplate marked with creator "MAP" and a
' timestamped info line. That object is then serialized through a Newtonsoft JObject. The result
' is a code: 0 when the file is written, -99 when the table is missing or empty or the file name
' is blank, and -999 on any exception.
Imports Newtonsoft.Json.Linq

Module ModBulkTemplate

    Friend Function ExportBulkTemplateMAP(ByRef viewColumn As RefData_DS.vViewColumnDataTable, Filename As String) As Integer

        Dim intErrorCode As Integer = -99

        Try

            If viewColumn IsNot Nothing AndAlso viewColumn.Rows.Count > 0 And Not String.IsNullOrEmpty(Filename) Then

                ' Convert the table to a list of BulkTemplatePoint
                Dim lstpoints As List(Of BulkTemplatePoint) = New List(Of BulkTemplatePoint)

                For Each tp As RefData_DS.vViewColumnRow In viewColumn.Rows

                    Dim point As New BulkTemplatePoint

                    With point
                        ' Row fields map one-to-one onto the point; PropertyID is stored as its
                        ' text form.
                        .ID = tp.ObjectInstance
                        .ClassId = tp.ObjectType_ID
                        .Attribute = tp.PropertyID.ToString
                        .Name = tp.ObjectName
                        .LongName = tp.ObjectDescription
                    End With

                    lstpoints.Add(point)

                Next

                Dim btmap As New BulkTemplate
                With btmap
                    .Creator = "MAP"
                    .MapTemplateInfo = "Point Summary Template created at: " + Format(Date.Now, "yyyy-MM-dd HH:mm").ToString
                    .MapTemplatePoints = lstpoints
                End With

                Dim jsonBulk As JObject = JToken.FromObject(btmap)

                'replace any existing file
                If IO.File.Exists(Filename) Then Kill(Filename)

                IO.File.WriteAllText(Filename, jsonBulk.ToString)

                ' Reached only after WriteAllText returns, so 0 means the whole JSON text was
                ' written.
                intErrorCode = 0

            End If

        Catch ex As Exception
            intErrorCode = -999
        End Try

        Return intErrorCode

    End Function


End Module
