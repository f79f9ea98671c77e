Imports Base
Imports Base.Business

#Region "Class clsAccess"

Public Class clsAccess
    Inherits BusinessObject

    ''' <summary>
    ''' The connection string and the data access class name ("DataAccessOdbc" or "DataAccessOleDb")
    ''' are handed on to BusinessObject.
    ''' </summary>
    Public Sub New(ByRef sConnectionString As String, ByRef sDataAccessClass As String)
        MyBase.New(sConnectionString, sDataAccessClass)
    End Sub

#Region "DATABASE ACCESS"

    Public Function GetMDBdata(ByRef sAccessTableName As String, ByRef sAccessFieldName As String) As DataTable

        ' Closing brackets in the field name are doubled so it stays one bracketed identifier, and a
        ' missing name becomes empty; the table name goes in as given. Rows equal to the empty
        ' string are dropped, and so are NULLs, since a comparison with NULL is never true.
        Dim sField As String = If(sAccessFieldName Is Nothing, "", sAccessFieldName.Replace("]", "]]"))
        Dim sSQL As String = " SELECT  [" & sField & "]  FROM  " & sAccessTableName & " WHERE  [" & sField & "] <> '' "

        Me.TableName = sAccessTableName

        ' Any failure is formatted and turned into Nothing, so callers must test the result for
        ' Nothing instead of catching.
        Try
            Dim aDS As DataSet = GetDataSet(sSQL)
            If aDS IsNot Nothing Then
                Return aDS.Tables(0)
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

#End Region
