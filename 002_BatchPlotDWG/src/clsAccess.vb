Imports Base

Public Class clsAccess
    Inherits Base.Business.BusinessObject

#Region "DATABASE ACCESS"

    Public Function GetMDBdata(ByRef sAccessTableName As String, ByRef sAccessFieldName As String) As DataTable

        ' Closing brackets in the field name are doubled so it stays one bracketed identifier; the
        ' table name goes in as given. Rows equal to the empty string are dropped, and so are
        ' NULLs, since a comparison with NULL is never true.
        Dim sSQL As String = " SELECT  " _
        & "[" & Replace(sAccessFieldName, "]", "]]") & "]" _
        & "  FROM  " & sAccessTableName _
        & " WHERE  " _
        & "[" & Replace(sAccessFieldName, "]", "]]") & "]" _
        & " <> " _
        & "'" & "' "

        TableName = sAccessTableName

        ' Any failure is formatted and turned into Nothing, so callers must test the result for
        ' Nothing instead of catching.
        Try
            If GetDataSet(sSQL) IsNot Nothing Then
                Return GetDataSet(sSQL).Tables(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            clsError.FormatErrorText(ex, "")
            Return Nothing
        End Try

    End Function

    Public Function GetSchemaFromAccessMDB(ByRef sCollectionName As String, ByRef sRestrictions() As String) As DataTable

        Try
            ' Failures also come back as Nothing here.
            Return GetSchema(sCollectionName, sRestrictions)
        Catch ex As Exception
            clsError.FormatErrorText(ex, "")
            Return Nothing
        End Try

    End Function

#End Region


End Class
