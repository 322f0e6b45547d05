Partial Class DataSet_Info
End Class
