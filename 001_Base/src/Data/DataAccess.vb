Imports System.Data.OleDb
Imports System.Data.Odbc

Namespace Data

    ' This is the CDataSet class. It is just like a DataSet except that it also 
    ' knows its DataAdapter, keeping the DataAdapter bound to the DataSet. This
    ' simple capability makes for much more encapsulated data and much 
    ' simpler code and SQL
    Public Class CDataSet
        Inherits DataSet
        ''' <summary>
        ''' The adapter created by GetDataSet; SaveDataSet reuses it so the command builder can
        ''' derive insert, update and delete from the original SELECT.
        ''' </summary>
        Private _dataAdapter As System.Data.Common.DbDataAdapter

        ' Property to save/return the DataAdapter.
        Public Property DataAdapter() As System.Data.Common.DbDataAdapter
            Get
                Return _dataAdapter
            End Get
            Set(ByVal theDataAdapter As System.Data.Common.DbDataAdapter)
                _dataAdapter = theDataAdapter
            End Set
        End Property
    End Class

    ' This is an abstract class for Data Access that will allow you to 
    ' handle Odbc and OleDb data in the same way. 
    Public MustInherit Class DataAccessBase

        ''' <summary>
        ''' Read every time a connection is opened, so a change only affects connections opened
        ''' afterwards.
        ''' </summary>
        Public ConnectionString As String

        ' This function will open a connection to the data source.
        Public MustOverride Function OpenConnection() As IDbConnection

        ' This function will create a command object for a given 
        ' connection and command text.
        Public MustOverride Function CreateCommand(ByVal cmdText As String, ByVal connection As IDbConnection) As IDbCommand

        ' This function will fill a DataSet using the passed in 
        ' command and return the populated DataSet.
        Public MustOverride Function GetDataSet(ByVal command As String, _
                                                ByVal tableName As String) As DataSet

        ' This function will save the data in your DataSet to the
        ' database.
        Public MustOverride Function SaveDataSet(ByVal ds As DataSet) As Integer

        Public MustOverride Function ExecuteNonQuery(ByVal sSQL As String) As Integer

        Public MustOverride Function ExecuteNonQuery(ByVal sSQL As String, _
                                   ByVal sPara As String(), _
                                   ByVal sDbType() As OleDbType, _
                                   ByVal sValues() As String) As Integer

        Public MustOverride Function ExecuteNonQueryTransactions(ByVal sSQL() As String) As Integer

        Public MustOverride Function ExecuteScalar(ByVal sSQL As String) As Long

        Public MustOverride Function GetSchema(ByVal sCollectionName As String, _
                                         ByRef sRestrictions As String()) As System.Data.DataTable

    End Class

    ' This is Microsoft Odbc specific.
    Public Class DataAccessOdbc
        Inherits DataAccessBase

        Private DataAdapter As OdbcDataAdapter

        Public Sub New(ByRef sConnectionString As String)
            Me.ConnectionString = sConnectionString
        End Sub

        Public Overrides Function CreateCommand(ByVal cmdText As String, ByVal connection As IDbConnection) As _
            IDbCommand
            Return New OdbcCommand(cmdText, DirectCast(connection, OdbcConnection))
        End Function


        Public Overrides Function OpenConnection() As IDbConnection
            Dim connection As OdbcConnection = New OdbcConnection(Me.ConnectionString)
            ' Unlike the OLE DB version, this returns an already open connection. ExecuteScalar
            ' and GetSchema check State before opening, so they work with either.
            connection.Open()
            Return connection
        End Function

        Public Overrides Function GetDataSet(ByVal command As String, ByVal tableName As String) As DataSet
            Dim connection As IDbConnection = Nothing
            Try
                connection = Me.OpenConnection()
                Dim selectCommand As IDbCommand = Me.CreateCommand(command, connection)
                Dim ds As New CDataSet
                ds.DataAdapter = New OdbcDataAdapter(DirectCast(selectCommand, OdbcCommand))
                ' Fill names the new table after tableName. SaveDataSet always saves Tables(0), so
                ' this table must stay first in the DataSet.
                ds.DataAdapter.Fill(ds, tableName)
                Return ds
            Catch ex As Exception
                ' On failure the command text goes to clsError.FormatErrorText and Nothing is
                ' returned, so callers must check for Nothing.
                clsError.FormatErrorText(ex, command)
                Return Nothing
            Finally
                ' Fill leaves an open connection open. It is closed, not disposed, so the adapter
                ' kept in the CDataSet can open it again to save.
                If connection IsNot Nothing Then connection.Close()
            End Try
        End Function

        ' There is something important to note about saving a DataSet with ADO.NET
        ' In order to update, insert and delete from a DataSet, you must set a 
        ' CommandBuilder for the DataAdapter(<OLEDB>OleDbCommandBuilder or 
        ' <ODBC>OdbcCommandBuilder). This creates the InsertCommand, DeleteCommand, 
        ' and UpdateCommand automatically based on the SelectCommand of the DataAdapter
        ' Later versions of ADO.NET give you the ability to directly manipulate those
        ' Command objects, but they are exposed mostly to compensate for when the 
        ' Command builder is not sufficient. In this case we do not need to because
        ' it is sufficient for most cases. If you choose to override and manipulate 
        ' the Insert, Update, Delete commands manually then you can remove the command
        ' builder code below and set them in this object
        Public Overrides Function SaveDataSet(ByVal ds As DataSet) As Integer
            Dim da As OdbcDataAdapter

            ' If the dataset knows its data adapter then use it, otherwise create one
            If TypeOf ds Is CDataSet Then
                ' A CDataSet filled by the OLE DB class fails this cast. A plain DataSet gets an
                ' adapter with no SelectCommand, and the builder calls below then throw.
                da = CType(CType(ds, CDataSet).DataAdapter, OdbcDataAdapter)
            Else
                da = New OdbcDataAdapter()
            End If

            ' Create the command builder and let it build the insert, update, and delete
            ' from the DataAdapter's SelectCommand
            Dim cb As New OdbcCommandBuilder(da)
            ' The command builder only works from a SelectCommand on a single table that returns a
            ' primary key or unique column; otherwise these calls throw.
            da.DeleteCommand = cb.GetDeleteCommand()
            da.UpdateCommand = cb.GetUpdateCommand()
            da.InsertCommand = cb.GetInsertCommand()

            ' Returns the number of rows saved. Unlike the OLE DB version, update errors such as
            ' concurrency violations are not caught here and reach the caller.
            Return da.Update(ds, ds.Tables(0).ToString)
        End Function

        Public Overrides Function ExecuteNonQuery(ByVal sSQL As String) As Integer
            Try
                ' A failure returns 0, the same value as a statement that affected no rows.
                Using Connection As OdbcConnection = DirectCast(OpenConnection(), OdbcConnection)
                    Return New OdbcCommand(sSQL, Connection).ExecuteNonQuery
                End Using
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL)
                Return 0
            End Try
        End Function

        Public Overrides Function ExecuteNonQuery(ByVal sSQL As String, _
                              ByVal sPara As String(), _
                              ByVal sDbType() As OleDbType, _
                              ByVal sValues() As String) As Integer
            Dim c As OdbcCommand
            Dim Connection As OdbcConnection = DirectCast(OpenConnection(), OdbcConnection)
            Try
                c = New OdbcCommand(sSQL, Connection)

                ' As in the OLE DB overload: sValues sets the count, and ODBC binds the ? markers
                ' by position. The values go in as strings, which the driver converts to the
                ' column types; sDbType has no ODBC counterpart to hand on.
                For i As Integer = 0 To UBound(sValues)
                    c.Parameters.AddWithValue(sPara(i), sValues(i))
                Next

                Return c.ExecuteNonQuery
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL)
                Return 0
            Finally
                Connection.Close()
            End Try
        End Function

        Public Overrides Function ExecuteNonQueryTransactions(ByVal sSQL() As String) As Integer
            Dim odbcCom As OdbcCommand = New OdbcCommand
            Dim myConn As OdbcConnection = Nothing
            Dim myTrans As OdbcTransaction = Nothing

            Dim RowCount As Integer
            Dim i As Integer

            Try
                ' OpenConnection returns the connection already open.
                myConn = DirectCast(OpenConnection(), OdbcConnection)
                Try
                    myTrans = myConn.BeginTransaction(IsolationLevel.ReadCommitted)

                    odbcCom.Connection = myConn
                    odbcCom.Transaction = myTrans
                    For i = LBound(sSQL) To UBound(sSQL)
                        odbcCom.CommandText = sSQL(i)
                        RowCount = RowCount + odbcCom.ExecuteNonQuery()
                    Next

                    myTrans.Commit()
                Catch e As Exception
                    Try
                        myTrans.Rollback()
                    Catch
                    End Try

                    Return -1   'indicates failure
                Finally
                    myConn.Close()
                End Try
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL(i))
                Return -1
            End Try

            Return RowCount
        End Function

        Public Overrides Function ExecuteScalar(ByVal sSQL As String) As Long
            Dim myConn As OdbcConnection = DirectCast(Me.OpenConnection(), OdbcConnection)
            Try
                ' OpenConnection has already opened the connection, so this only opens one that
                ' was closed.
                If myConn.State <> ConnectionState.Open Then myConn.Open()
                ' An empty result comes back as Nothing, which converts to 0. A DBNull or
                ' non-numeric value fails the conversion and also yields 0, so 0 cannot separate
                ' "no value" from an error.
                ExecuteScalar = New OdbcCommand(sSQL, myConn).ExecuteScalar()
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL)
                ExecuteScalar = 0
            Finally
                ' Runs on success and on error, so the connection is always closed.
                myConn.Close()
            End Try
        End Function


        Public Overrides Function GetSchema(ByVal sCollectionName As String, _
                                            ByRef sRestrictions As String()) As System.Data.DataTable
            Dim myConn As OdbcConnection = DirectCast(Me.OpenConnection(), OdbcConnection)
            Try
                If myConn.State <> ConnectionState.Open Then myConn.Open()
                ' As in the OLE DB version, an empty or Nothing name returns the list of metadata
                ' collections.
                If Len(sCollectionName) > 0 Then
                    GetSchema = myConn.GetSchema(sCollectionName, sRestrictions)
                Else
                    GetSchema = myConn.GetSchema()
                End If
            Catch ex As Exception
                GetSchema = Nothing
            Finally
                myConn.Close()
            End Try
        End Function

    End Class

    ' This is Microsoft OleDb specific.
    Public Class DataAccessOleDb
        Inherits DataAccessBase

        Public Sub New(ByRef sConnectionString As String)
            Me.ConnectionString = sConnectionString
        End Sub

        Public Overrides Function CreateCommand(ByVal cmdText As String, ByVal connection As IDbConnection) As _
            IDbCommand
            Return New OleDbCommand(cmdText, DirectCast(connection, OleDbConnection))
        End Function

        Public Overrides Function OpenConnection() As IDbConnection
            ' Returns a closed connection. GetDataSet relies on Fill to open and close it, while
            ' the other methods call Open themselves.
            Return New OleDbConnection(Me.ConnectionString)
        End Function

        Public Overrides Function GetDataSet(ByVal command As String, ByVal tableName As String) As DataSet
            Try
                Dim connection As IDbConnection = Me.OpenConnection()
                Dim selectCommand As IDbCommand = Me.CreateCommand(command, connection)
                Dim ds As New CDataSet
                ds.DataAdapter = New OleDbDataAdapter(DirectCast(selectCommand, OleDbCommand))
                ds.DataAdapter.Fill(ds, tableName)
                Return ds
            Catch ex As Exception
                ' When FormatErrorText returns True the process ends here with exit code 0, and
                ' the caller never sees the Nothing.
                If clsError.FormatErrorText(ex, command) Then
                    Environment.Exit(0)
                End If
                Return Nothing
            End Try
        End Function

        ' There is something important to note about saving a DataSet with ADO.NET
        ' In order to update, insert and delete from a DataSet, you must set a 
        ' CommandBuilder for the DataAdapter(<OLEDB>OleDbCommandBuilder or 
        ' <ODBC>OdbcCommandBuilder). This creates the InsertCommand, DeleteCommand, 
        ' and UpdateCommand automatically based on the SelectCommand of the DataAdapter
        '
        ' Later versions of ADO.NET give you the ability to directly manipulate those
        ' Command objects, but they are exposed mostly to compensate for when the 
        ' Command builder is not sufficient. In this case we do not need to because
        ' it is sufficient for most cases. If you choose to override and manipulate 
        ' the Insert, Update, Delete commands manually then you can remove the command
        ' builder code below and set them in this object
        Public Overrides Function SaveDataSet(ByVal ds As DataSet) As Integer
            Dim da As OleDbDataAdapter

            ' If the dataset knows its data adapter then use it, otherwise create 
            ' one
            If TypeOf ds Is CDataSet Then
                da = CType(CType(ds, CDataSet).DataAdapter, OleDbDataAdapter)
            Else
                da = New OleDbDataAdapter()
            End If

            ' Create the command builder and let it build the insert, update, and 
            ' delete from the DataAdapter's SelectCommand
            Dim cb As New OleDbCommandBuilder(da)
            da.DeleteCommand = cb.GetDeleteCommand()
            da.UpdateCommand = cb.GetUpdateCommand()
            da.InsertCommand = cb.GetInsertCommand()

            Try
                ' Any failure, including a concurrency violation, is reported and returns -1.
                Return da.Update(ds, ds.Tables(0).ToString)
            Catch ex As Exception
                clsError.FormatErrorText(ex, "")
                Return -1
            End Try
        End Function

        Public Overrides Function ExecuteNonQuery(ByVal sSQL As String) As Integer
            Dim RtnVal As Integer
            Dim Connection As OleDbConnection = DirectCast(OpenConnection(), OleDbConnection)
            Try
                Connection.Open()
                RtnVal = New OleDbCommand(sSQL, Connection).ExecuteNonQuery
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL)
                ' This overload returns -1 on failure, while the parameter overload returns 0, so
                ' callers must know which one they called.
                RtnVal = -1
            Finally
                Connection.Close()
            End Try
            Return RtnVal
        End Function

        Public Overrides Function ExecuteNonQuery(ByVal sSQL As String, _
                             ByVal sPara As String(), _
                             ByVal sDbType() As OleDbType, _
                             ByVal sValues() As String) As Integer
            Dim c As OleDbCommand
            Dim Connection As OleDbConnection = DirectCast(OpenConnection(), OleDbConnection)

            Try

                Connection.Open()
                c = New OleDbCommand(sSQL, Connection)

                ' sValues sets the count. sPara and sDbType need at least as many entries, or the
                ' index error is caught and 0 is returned. An empty sValues adds no parameters.
                For i As Integer = 0 To UBound(sValues)
                    ' OLE DB matches parameters to ? placeholders by position, not by name, so the
                    ' order of the arrays must follow the SQL. Values are strings that the
                    ' provider converts to sDbType.
                    c.Parameters.Add(sPara(i), sDbType(i)).Value = sValues(i)
                Next

                Return c.ExecuteNonQuery
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL)
                Return 0
            Finally
                Connection.Close()
            End Try
        End Function

        Public Overrides Function ExecuteNonQueryTransactions(ByVal sSQL() As String) As Integer
            Dim oleDbCom As OleDbCommand = New OleDbCommand
            Dim myConn As OleDbConnection
            myConn = OpenConnection()
            Dim myTrans As OleDbTransaction = Nothing   'mytrans is local for our transaction only 

            Dim RowCount As Integer
            Dim i As Integer

            Try
                oleDbCom.Connection = myConn
                myConn.Open()
                Try
                    myTrans = myConn.BeginTransaction( _
                            IsolationLevel.ReadCommitted)
                    'This is a System.Data.IsolationLevel - s/be pessimistic
                    'Refer to other documentation for further information

                    oleDbCom.Connection = myConn
                    oleDbCom.Transaction = myTrans
                    ' Statements run in array order inside one transaction, and RowCount sums
                    ' their counts. For example, statements affecting 2, 0 and 5 rows return 7. An
                    ' empty array commits nothing and returns 0.
                    For i = LBound(sSQL) To UBound(sSQL)
                        oleDbCom.CommandText = sSQL(i)
                        RowCount = RowCount + oleDbCom.ExecuteNonQuery()
                    Next

                    ' Commit is reached only after every statement has succeeded.
                    myTrans.Commit()
                Catch e As Exception
                    Try
                        ' Any failure rolls back all statements. An error from Rollback itself is
                        ' swallowed, so the caller only sees -1.
                        myTrans.Rollback()
                    Catch
                    End Try

                    ' This path does not call clsError, so failed statements are not reported.
                    Return -1   'indicates failure
                Finally
                    ' Runs after Commit or Rollback, and before either Return takes effect.
                    myConn.Close()
                End Try
            Catch ex As Exception
                ' Only failures outside the inner block arrive here, such as Open; i is still 0
                ' then, so the first statement is reported.
                clsError.FormatErrorText(ex, sSQL(i))
                Return -1
            End Try

            Return RowCount
        End Function

        Public Overrides Function ExecuteScalar(ByVal sSQL As String) As Long
            Dim myConn As OleDbConnection = DirectCast(Me.OpenConnection(), OleDbConnection)
            Try
                myConn.Open()
                ' Same conversion rules as the ODBC version: Nothing gives 0, and any failure is
                ' reported and gives 0.
                ExecuteScalar = New OleDbCommand(sSQL, myConn).ExecuteScalar()
            Catch ex As Exception
                clsError.FormatErrorText(ex, sSQL)
                ExecuteScalar = 0
            Finally
                myConn.Close()

            End Try
        End Function


        Public Overrides Function GetSchema(ByVal sCollectionName As String, _
                                            ByRef sRestrictions As String()) As System.Data.DataTable
            Dim myConn As OleDbConnection = DirectCast(Me.OpenConnection(), OleDbConnection)
            Try
                myConn.Open()

                ' Len of Nothing is 0, so an empty or Nothing name returns the list of metadata
                ' collections. Otherwise sRestrictions filters the named collection by position.
                If Len(sCollectionName) > 0 Then
                    GetSchema = myConn.GetSchema(sCollectionName, sRestrictions)
                Else
                    GetSchema = myConn.GetSchema
                End If
            Finally
                myConn.Close()
            End Try
        End Function

    End Class
End Namespace
