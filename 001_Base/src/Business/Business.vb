' Business objects wrap a data access object chosen by name at construction. They read tables
' through it and can check a DataSet against a BusinessRule before saving it. A subclass sets
' TableName and FieldList, calls GetDataSet to load rows, and passes the edited DataSet back to
' SaveDataSet. The rule object keeps its messages between calls. So SaveDataSet clears them, runs
' the required-field check and then the subclass hook, and saves only when no message remains. The
' other methods pass SQL straight through to the data access object.
Imports System.Collections.Specialized

Namespace Business
    ' This is a base class for Business Layer classes that implements 
    ' Fetch and Save as well as reference to the Data Access object and its 
    ' Connection String. 
    Public Class BusinessObject

        Dim DataAccessObject As Data.DataAccessBase

        Private _businessRuleObject As BusinessRule = Nothing

        Public Property BusinessRuleObject() As BusinessRule
            Get
                Return _businessRuleObject
            End Get
            Set(ByVal value As BusinessRule)
                _businessRuleObject = value
            End Set
        End Property

        Private _tableName As String

        ''' <summary>
        ''' Writes through to the data access object, so any of its methods that call OpenConnection
        ''' use the new value from their next call on.
        ''' </summary>
        Public WriteOnly Property SetConnectionString() As String
            Set(ByVal Value As String)
                DataAccessObject.ConnectionString = Value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return _tableName
            End Get
            Set(ByVal value As String)
                _tableName = value
            End Set
        End Property

        ''' <summary>
        ''' Only the exact names DataAccessOdbc and DataAccessOleDb are recognized. Any other value
        ''' leaves DataAccessObject as Nothing.
        ''' </summary>
        Public Sub New(ByRef sConnectionString As String, ByRef sDataAccessClass As String)
            If (sDataAccessClass = "DataAccessOdbc") Then
                DataAccessObject = New Data.DataAccessOdbc(sConnectionString)
            ElseIf (sDataAccessClass = "DataAccessOleDb") Then
                DataAccessObject = New Data.DataAccessOleDb(sConnectionString)
            End If
        End Sub

        ''' <summary>
        ''' Defaults to every column, and the parameterless GetDataSet puts it verbatim into the
        ''' SELECT list.
        ''' </summary>
        Private _fieldList As String = "*"

        Public Property FieldList() As String
            Get
                Return _fieldList
            End Get
            Set(ByVal value As String)
                _fieldList = value
            End Set
        End Property

        ' This function will return a DataSet populated to the caller. It is 
        ' overloaded so that a default command can be used. This method 
        ' builds a select command using the field list and the table name.
        Protected Function GetDataSet() As DataSet
            ' With FieldList "Id, Name" and TableName "Customer" this yields SELECT Id, Name FROM
            ' Customer, with no quoting added.
            Dim SQL As String = "SELECT " & FieldList & " FROM " & TableName
            Return GetDataSet(SQL)
        End Function

        ' This function will return a DataSet populated to the caller.
        Protected Function GetDataSet(ByRef command As String) As DataSet
            ' TableName also names the DataTable that gets filled.
            Return DataAccessObject.GetDataSet(command, TableName)
        End Function

        ' This function will save this business object to the database.
        Public Function SaveDataSet(ByVal ds As DataSet) As Integer
            Dim Save As Boolean = True
            Dim lTableName As String = ""

            If (Not BusinessRuleObject Is Nothing) Then
                ' Validation looks up the table by name, so a blank TableName falls back to the
                ' name of the first table in the DataSet.
                If (TableName.Trim = "") Then
                    lTableName = ds.Tables(0).ToString
                Else
                    lTableName = TableName
                End If
                ' Clearing first stops messages from an earlier failed save from blocking this
                ' one. The hook runs after the required-field check and can add more messages.
                BusinessRuleObject.ClearBrokenRules()
                BusinessRuleObject.CheckRequiredFields(ds, lTableName)
                BusinessRuleObject.CheckRulesHook(ds, lTableName)
                ' The decision reads the count rather than the return value of
                ' CheckRequiredFields, so rules added by the hook also stop the save.
                Save = (BusinessRuleObject.BrokenRuleCount = 0)
            End If
            If (Save) Then
                Return DataAccessObject.SaveDataSet(ds)
            Else
                ' -1 means validation failed, and the messages are in
                ' BusinessRuleObject.BrokenRules. A failed OLE DB save returns -1 as well.
                Return -1
            End If
        End Function

        Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
            Return DataAccessObject.ExecuteNonQuery(sSQL)
        End Function

        Public Function ExecuteNonQuery(ByVal sSQL As String, _
                             ByVal sPara As String(), _
                             ByVal sDbType() As OleDb.OleDbType, _
                             ByVal sValues() As String) As Integer
            Return DataAccessObject.ExecuteNonQuery(sSQL, sPara, sDbType, sValues)
        End Function

        Public Function ExecuteNonQueryTransactions(ByVal sSQL() As String) As Integer
            Return DataAccessObject.ExecuteNonQueryTransactions(sSQL)
        End Function

        Public Function ExecuteScalar(ByVal sSQL As String) As Long
            Return DataAccessObject.ExecuteScalar(sSQL)
        End Function

        Public Function GetSchema(ByVal sCollectionName As String, ByRef sRestrictions As String()) As DataTable
            Return DataAccessObject.GetSchema(sCollectionName, sRestrictions)
        End Function

    End Class

    ''' <summary>
    ''' Subclasses fill RequiredFields and may override CheckRulesHook. Messages collect in
    ''' BrokenRules until cleared.
    ''' </summary>
    Public MustInherit Class BusinessRule
        Public BrokenRules As New StringCollection

        Private _requiredFields As New StringCollection

        Public Property RequiredFields() As StringCollection
            Get
                Return _requiredFields
            End Get
            Set(ByVal value As StringCollection)
                _requiredFields = value
            End Set
        End Property

        Public ReadOnly Property BrokenRuleCount() As Integer
            Get
                Return BrokenRules.Count
            End Get
        End Property

        Public Sub AddBrokenRule(ByVal brokenRule As String)
            ' Duplicates are dropped, so a field that is empty in many rows yields one message.
            If (Not BrokenRules.Contains(brokenRule)) Then
                BrokenRules.Add(brokenRule)
            End If
        End Sub

        Public Function CheckRequiredFields(ByVal ds As DataSet, ByVal tableName As String) As Boolean
            ' Every row is checked except deleted ones, and a table with no rows breaks no rule.
            Dim s As String
            Dim RequiredField As Boolean

            For Each row As DataRow In ds.Tables(tableName).Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim Enumerator As StringEnumerator = RequiredFields.GetEnumerator
                While Enumerator.MoveNext
                    Dim d As String
                    Dim f As String
                    s = Enumerator.Current
                    d = ""
                    f = ""
                    ' Each entry is either a column name or "column, label". For "CustName,
                    ' Customer name" the check reads column CustName and reports "Customer name is
                    ' a required field". A comma at position 0 makes the whole entry serve as both
                    ' name and label.
                    Dim i As Integer = s.IndexOf(",")
                    If i > 0 Then
                        d = s.Substring(0, i).Trim
                        f = s.Substring(i + 1).Trim
                    Else
                        d = s
                        f = s
                    End If
                    ' Emptiness depends on the runtime type: empty strings and zero Int32 or
                    ' Decimal values are flagged. Any other type, DBNull included, counts as
                    ' filled. A name that is not a column of the table throws.
                    Select Case row(d).GetType.ToString
                        Case "System.String"
                            RequiredField = (row(d).ToString = "")
                        Case "System.Int32"
                            RequiredField = (CInt(row(d)) = 0)
                        Case "System.DateTime"
                            RequiredField = (row(d).ToString = "")
                        Case "System.Decimal"
                            RequiredField = (CDec(row(d)) = 0)
                        Case Else
                            RequiredField = False
                    End Select
                    If RequiredField Then
                        AddBrokenRule(f.ToString & " is a required field")
                    End If
                End While
            Next
            ' Also returns false if messages were already present before this call, since nothing
            ' is cleared here.
            Return BrokenRuleCount = 0
        End Function

        Public Overridable Sub CheckRulesHook(ByVal ds As DataSet, ByVal tableName As String)
            'This method should be overridden in child classes to perform custom validation
        End Sub

        Public Sub ClearBrokenRules()
            BrokenRules.Clear()
        End Sub

        Public Sub ClearRule(ByVal brokenRule As String)
            ' Removes the first matching message, and a message that is not present is ignored.
            BrokenRules.Remove(brokenRule)
        End Sub

        Public Function GetBrokenRule(ByVal index As Integer) As String
            Return BrokenRules.Item(index)
        End Function

    End Class

End Namespace
