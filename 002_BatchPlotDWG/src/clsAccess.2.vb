Imports System.Data.OleDb
Imports Base.Business
Imports Base.Data

#Region "Class clsAccess"

Public Class clsAccess
    Inherits BusinessObject

#Region "Method Get Data"

    Public Function GetMDBdata(ByRef sAccessTableName As String, ByRef sAccessFieldName As String) As DataTable
        ' Doubling "]" stops a bracket in the field name from closing the bracketed
        ' identifier; a missing name becomes empty.
        Dim sField As String = If(sAccessFieldName Is Nothing, "", sAccessFieldName.Replace("]", "]]"))
        ' The "<> ''" test drops empty strings and Null values, since comparing Null never
        ' yields true.
        Dim sSQL As String = " SELECT  [" & sField & "]  FROM  " & sAccessTableName & " WHERE  [" & sField & "] <> '' "
        Me.TableName = sAccessTableName
        Dim aDS As DataSet
        Try

            aDS = GetDataSet(sSQL)
            If Not aDS Is Nothing Then
                Return GetDataSet(sSQL).Tables(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Errors are reported, not thrown, so callers get Nothing and must check for it.
            Base.clsError.FormatErrorText(ex, "")
            Return Nothing
        End Try
    End Function

    Public Function GetSchemaFromAccessMDB(ByRef sCollectionName As String, ByRef sRestrictions As String()) As DataTable
        Try
            Return GetSchema(sCollectionName, sRestrictions)
        Catch ex As Exception
            Base.clsError.FormatErrorText(ex, "")
            Return Nothing
        End Try
    End Function


#End Region

End Class

#End Region
