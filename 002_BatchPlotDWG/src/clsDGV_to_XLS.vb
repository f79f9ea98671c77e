''' <summary>
''' Exports the rows of a DataGridView to a new Excel workbook, spreading them over sheets named
''' "1", "2" and so on when they pass one sheet's row budget. The ODBC route creates and saves a
''' workbook that holds only header rows through the Base.clsExcel wrapper. It then opens that file
''' as an ODBC data source, inserts each grid row with a parameterized INSERT, and afterwards styles
''' the headers through Excel. The COM routes write every cell through the automation object, and
''' one overload also turns chosen columns into hyperlinks. All routes fetch values through
''' CellByHeader, poll Form1's exit button between rows so the user can cancel, and raise
''' clsDGV_to_XLS_Event with progress text.
''' </summary>
Public Class clsDGV_to_XLS

    ''' <summary>
    ''' Carries progress text such as "Row: 5 of 200" during the row loop; an empty string is raised
    ''' after the loop, which the ODBC route skips when the user cancels.
    ''' </summary>
    Public Event clsDGV_to_XLS_Event(ByVal Text As String)

    ''' <summary>
    ''' Creates the workbook with Excel first, because the ODBC driver needs existing sheets whose
    ''' first row names the columns. sColumnTitles fixes which grid columns are exported and in what
    ''' order, and defaults to every column's header text in dgv.Columns order.
    ''' </summary>
    Public Sub WriteDataGridViewToXLS_ODBC(ByRef dgv As DataGridView, Optional ByVal sColumnTitles() As String = Nothing)
        Dim saveFileDialog1 As New SaveFileDialog
        saveFileDialog1.Filter = "xls files (*.xls)|*.xls|All files (*.*)|*.*"
        saveFileDialog1.FilterIndex = 2
        ' FilterIndex 2 preselects "All files", so the extension check below supplies .xls when
        ' the user types a bare name.
        saveFileDialog1.RestoreDirectory = True

        If saveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Len(saveFileDialog1.FileName) < 1 Then Exit Sub
            ' Any other extension, or none, gets .xls appended, so "data.txt" becomes
            ' "data.txt.xls"; the driver used below is the .xls one.
            If System.IO.Path.GetExtension(saveFileDialog1.FileName).ToLower <> ".xls" Then
                saveFileDialog1.FileName &= ".xls"
            End If

            Dim oExcel As New Base.clsExcel
            ' Any result other than 1 from ConnectToExcel falls back to StartExcel, and the export
            ' stops only if both fail.
            If oExcel.ConnectToExcel(True, True, False, True) <> 1 Then
                If oExcel.StartExcel(True, True, False) = False Then
                    MsgBox("Cannot start Excel!")
                    Exit Sub
                End If
            End If
            If oExcel.AddWorkbook() = False Then
                MsgBox("Cannot create new Excel file!")
                Exit Sub
            End If
            Dim iTabs As Integer
            ' Int applies to the row count before dividing, and CInt then rounds. Example: 130001
            ' rows give 130000 / 65000 = 2, so 3 sheets.
            iTabs = CInt(Int(dgv.Rows.Count() - 1) / 65000) + 1
            ' Keeps at least one sheet, so the header row and the ODBC table exist even for an
            ' empty grid.
            If iTabs < 1 Then iTabs = 1

            If sColumnTitles Is Nothing Then
                ' ReDim Preserve on Nothing creates a one-element array, and each column after the
                ' first grows it by one, so the titles follow dgv.Columns order.
                ReDim Preserve sColumnTitles(0)
                Dim I As Integer = 0
                For Each column As DataGridViewColumn In dgv.Columns
                    I += 1
                    If I > 1 Then ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                    sColumnTitles(UBound(sColumnTitles)) = column.HeaderText
                Next
            End If

            ' Builds the bracketed column list for the INSERT; titles A and B give "[A],[B]" once
            ' Mid cuts the trailing comma, and the brackets let headers with spaces act as column
            ' names.
            Dim sColumns As String = ""
            For I As Integer = 0 To UBound(sColumnTitles)
                sColumns = sColumns & "[" & sColumnTitles(I) & "],"
            Next I
            sColumns = Mid(sColumns, 1, Len(sColumns) - 1)

            ' Sheets are added from the highest number down to "1". Each gets the titles in row 1,
            ' and those header cells become the column names the INSERT statements refer to.
            For I As Integer = iTabs To 1 Step -1

                oExcel.AddSheet(CStr(I), True)

                If sColumnTitles Is Nothing Then
                    Dim iIndex As Integer = 0
                    For Each column As DataGridViewColumn In dgv.Columns
                        iIndex += 1
                        oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, iIndex) = column.HeaderText
                    Next
                Else
                    For X As Integer = 0 To UBound(sColumnTitles)
                        oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, X + 1) = sColumnTitles(X)
                    Next
                End If
            Next

            ' The workbook must be saved and closed before the ODBC connection opens the same
            ' file; if SaveAs fails, nothing further happens.
            If oExcel.SaveAs(saveFileDialog1.FileName) = True Then

                oExcel.CloseWorkbook(False)
                oExcel = Nothing
                ' Forcing a collection and waiting for finalizers lets the released COM objects go
                ' before the driver opens the file.
                GC.Collect()
                GC.WaitForPendingFinalizers()

                '<Created with 'Connection String Builder' build 8631>
                '-----------------------------------------------------
                'Provider (ConnectionStringProviderPage)

                Dim sProvider As String = ""
                Dim sUIDControl As String = "UID=;"
                Dim sPWDControl As String = "PWD=;"
                Dim sDRIVERControl As String = "DRIVER={Microsoft Excel Driver (*.xls)};"
                Dim sDRIVERIDControl As String = "DriverId=790;"
                Dim sFILEPATHControl As String = saveFileDialog1.FileName
                Dim sDBQControl As String = "DBQ=" & sFILEPATHControl
                Dim sREADONLYControl As String = "ReadOnly=FALSE;"
                ' DBQ comes last and carries the saved path, and ReadOnly=FALSE is what permits
                ' the INSERTs.
                Dim sConnectionString As String = "Provider=MSDASQL.1;" & sUIDControl & sPWDControl & sProvider & sDRIVERControl & sDRIVERIDControl & sREADONLYControl & sDBQControl
                '-----------------------------------------------------
                'End Created with 'Connection String Builder'

                Dim cnODBC As System.Data.Odbc.OdbcConnection
                Dim cmdODBC As System.Data.Odbc.OdbcCommand
                Dim iRow As Integer
                Dim iRowOnTab As Integer = 1
                Dim sSQL As String
                Dim sRows As String = ""
                Dim sTable As String

                cnODBC = New System.Data.Odbc.OdbcConnection
                cnODBC.ConnectionString = sConnectionString

                Try
                    cmdODBC = New System.Data.Odbc.OdbcCommand
                    cnODBC.Open()
                    For Each r As DataGridViewRow In dgv.Rows
                        iRow += 1
                        iRowOnTab += 1

                        ' DoEvents lets the form handle a click on its exit button. When that
                        ' button reads "Exit", Exit Sub ends the export at once and the Finally
                        ' block still closes the connection.
                        Application.DoEvents()
                        If Form1.btnExit.Text = "Exit" Then Exit Sub
                        RaiseEvent clsDGV_to_XLS_Event("Row: " & iRow.ToString & " of " & dgv.Rows.Count.ToString)

                        ' iRowOnTab is already 2 on the first row, so 2 / 65000 rounds up to sheet
                        ' "1". The 65000th grid row gives 65001 and lands on sheet "2", as iTabs counts.
                        sTable = CInt(Math.Ceiling(iRowOnTab / 65000)).ToString

                        sRows = String.Empty
                        ' Parameters are cleared and refilled for each row. ODBC placeholders are
                        ' positional, so the order of adding, not the @p names, ties each value to
                        ' its column.
                        cmdODBC.Parameters.Clear()
                        Try
                            If r Is Nothing Then System.Diagnostics.Debugger.Break()
                            For X As Integer = 0 To UBound(sColumnTitles)
                                ' A cell with no value is sent as an empty string; a "?" is added
                                ' in both branches so the placeholders always match the column
                                ' count.
                                If CellByHeader(r, sColumnTitles(X)).Value Is Nothing Then
                                    sRows = sRows & "?,"
                                    cmdODBC.Parameters.AddWithValue("@p" & X.ToString, String.Empty)
                                Else
                                    sRows = sRows & "?,"
                                    cmdODBC.Parameters.AddWithValue("@p" & X.ToString, CellByHeader(r, sColumnTitles(X)).Value.ToString)
                                End If
                            Next
                            sRows = Mid(sRows, 1, Len(sRows) - 1)

                            ' Example: sheet "2" with columns "[A],[B]" gives INSERT INTO [2$]
                            ' ([A],[B]) VALUES (?,?).
                            sSQL = "INSERT INTO [TABLE_NAME$] (COLUMNS) VALUES (" & sRows & ")"
                            sSQL = Replace(sSQL, "TABLE_NAME", sTable)
                            sSQL = Replace(sSQL, "COLUMNS", sColumns)
                            cmdODBC.CommandText = sSQL
                            cmdODBC.Connection = cnODBC
                            ' A row whose insert throws is reported and skipped, and the loop moves
                            ' on to the next row.
                            cmdODBC.ExecuteNonQuery()
                        Catch ex As Exception
                            Base.clsError.FormatErrorText(ex, sSQL)
                        End Try
                    Next
                    cnODBC.Close()

                    RaiseEvent clsDGV_to_XLS_Event("")

                    ' Opens the finished file with the program registered for .xls, then attaches
                    ' a new wrapper to Excel to format the header cells.
                    Process.Start(saveFileDialog1.FileName)

                    oExcel = New Base.clsExcel
                    If oExcel.ConnectToExcel(True, True, False, True) <> 1 Then
                        If oExcel.StartExcel(True, True, False) = False Then
                            MsgBox("Cannot start Excel!")
                            Exit Sub
                        End If
                    End If

                    ' Bolds row 1 for every title on each sheet and shades it through
                    ' ColorInterior.
                    For I As Integer = iTabs To 1 Step -1
                        For X As Integer = 0 To UBound(sColumnTitles)
                            oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, X + 1).Font.Bold = True
                            oExcel.ColorInterior(1, (X + 1).ToString, 15)
                        Next
                    Next

                    MsgBox("Finished exporting to Excel.")

                Catch ex As Exception
                    ' Failures outside a single row's insert, such as opening the connection, end
                    ' the export here and are reported.
                    Base.clsError.FormatErrorText(ex, "")
                Finally
                    cnODBC.Close()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the cells one by one through Excel automation into a new workbook and leaves Excel
    ''' visible; no file is chosen here.
    ''' </summary>
    Public Sub WriteDataGridViewToXLS_COM(ByRef dgv As DataGridView, Optional ByVal sColumnTitles() As String = Nothing)
        '- sColumnTitles can list the exact order of column headers
        '  that you want to appear on the output, and may contain
        '  columns that are not part of the dgv.
        '  Column Header is used for Header.

        'Check if Excel is running, if so, connect to it and add a workbook
        Dim oExcel As New Base.clsExcel
        ' The result is treated as a count of Excel processes. With one or more, the wrapper
        ' attaches and adds a workbook; with none, StartExcel is called instead.
        Dim iRunning As Integer = oExcel.IsProcessRunning("excel")
        If iRunning > 0 Then
            If oExcel.ConnectToExcel(True, True, False, True) < 1 Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
            oExcel.AddWorkbook()
        ElseIf iRunning = 0 Then
            'Excel is not running.
            'Start it
            Application.DoEvents()
            If oExcel.StartExcel(True, True, False) = False Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
        End If

        'Add tabs if necessary
        Dim iTabs As Integer
        ' A sheet holds 64999 rows below its header. Example: 130000 rows give Int(2.00001) + 1 = 3
        ' sheets.
        iTabs = CInt(Int((dgv.Rows.Count() - 1) / 64999)) + 1
        If iTabs < 1 Then iTabs = 1

        If sColumnTitles Is Nothing Then
            'Add the tab(s) and define the column headers for each tab
            For I As Integer = iTabs To 1 Step -1
                oExcel.AddSheet(CStr(I), True)
                ' ReDim Preserve to one element on every sheet pass truncates the list, so after
                ' the last pass it holds the grid's header texts exactly once.
                ReDim Preserve sColumnTitles(0)
                Dim iIndex As Integer = 0
                For Each column As DataGridViewColumn In dgv.Columns
                    iIndex += 1
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, iIndex) = column.HeaderText
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, iIndex).Font.Bold = True
                    oExcel.ColorInterior(1, iIndex.ToString, 15)
                    If iIndex > 1 Then ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                    sColumnTitles(UBound(sColumnTitles)) = column.HeaderText
                Next
            Next
        Else
            'Add the tab(s) and define the column headers for each tab
            For I As Integer = iTabs To 1 Step -1
                oExcel.AddSheet(CStr(I), True)
                For X As Integer = 0 To UBound(sColumnTitles)
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, X + 1) = sColumnTitles(X)
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, X + 1).Font.Bold = True
                    oExcel.ColorInterior(1, (X + 1).ToString, 15)
                Next
            Next
        End If

        'Data Entry
        Dim iRow As Integer = 1
        ' iRow starts at the header row and is raised before each write, so data lands from row 2.
        ' Once iRow has reached 65000, the next grid row resets it to 1, moves to the next sheet
        ' and is written to row 2 there.
        Dim iTab As Integer = 1
        ' Starts at 1 and is raised before reporting, so iTotalRows - 1 is the 1-based number of
        ' the current grid row.
        Dim iTotalRows As Integer = 1
        For Each dr As DataGridViewRow In dgv.Rows
            If iRow Mod 65000 = 0 Then
                iRow = 1
                iTab += 1
            End If
            iTotalRows += 1
            iRow += 1

            'If the user press the exit button, leave
            Application.DoEvents()
            ' Exit For still makes Excel visible and shows the finished message, with the rows
            ' written so far left in the sheets.
            If Form1.btnExit.Text = "Exit" Then Exit For

            RaiseEvent clsDGV_to_XLS_Event("Row: " & (iTotalRows - 1).ToString & " of " & dgv.Rows.Count.ToString)

            Try
                For X As Integer = 0 To UBound(sColumnTitles)
                    ' A cell with no value is written as an empty string. If a title matches no
                    ' column header, the catch reports it and leaves the rest of that row blank.
                    oExcel.MyWorkBook.Sheets(CStr(iTab)).Cells(iRow, X + 1) = Convert.ToString(CellByHeader(dr, sColumnTitles(X)).Value)

                Next X
            Catch ex As Exception
                Base.clsError.FormatErrorText(ex, "")
            End Try
        Next dr

        RaiseEvent clsDGV_to_XLS_Event("")
        ' Excel is made visible before the wrapper is disposed, so the workbook ends up on screen.
        oExcel.ExcelApp.Visible = True
        oExcel.Dispose()
        oExcel = Nothing
        MsgBox("Finished exporting to Excel.")
    End Sub

    ''' <summary>
    ''' Exports the same way as the overload above, except that it refuses to run when more than one
    ''' Excel process exists and turns two chosen title positions into hyperlinks.
    ''' </summary>
    Public Sub WriteDataGridViewToXLS_COM(ByRef dgv As DataGridView, ByVal iLinkOnColumn1 As Integer, ByVal iLinkOnColumn2 As Integer, Optional ByVal sColumnTitles() As String = Nothing)
        '- sColumnTitles can list the exact order of column headers
        '  that you want to appear on the output, and may contain
        '  columns that are not part of the dgv.
        '  Column Header is used for Header.

        'Check if Excel is running, if so, connect to it and add a workbook
        Dim oExcel As New Base.clsExcel
        Dim iRunning As Integer = oExcel.IsProcessRunning("excel")
        ' With more than one Excel process, the export stops before any workbook or sheet is
        ' created.
        If iRunning > 1 Then
            MsgBox("You have multiple Excel sessions open!" & vbCrLf & "Please close the extra Excel sessions and try again!")
            Exit Sub
        ElseIf iRunning = 1 Then
            If oExcel.ConnectToExcel(True, True, False, True) <> 1 Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
            oExcel.AddWorkbook()
        ElseIf iRunning = 0 Then
            'Excel is not running.
            'Start it
            Application.DoEvents()
            If oExcel.StartExcel(True, True, False) = False Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
        End If

        'Add tabs if necessary
        Dim iTabs As Integer
        iTabs = CInt(Int((dgv.Rows.Count() - 1) / 64999)) + 1
        If iTabs < 1 Then iTabs = 1

        If sColumnTitles Is Nothing Then
            'Add the tab(s) and define the column headers for each tab
            For I As Integer = iTabs To 1 Step -1
                oExcel.AddSheet(CStr(I), True)
                ReDim Preserve sColumnTitles(0)
                Dim iIndex As Integer = 0
                For Each column As DataGridViewColumn In dgv.Columns
                    iIndex += 1
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, iIndex) = column.HeaderText
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, iIndex).Font.Bold = True
                    oExcel.ColorInterior(1, iIndex.ToString, 15)
                    If iIndex > 1 Then ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                    sColumnTitles(UBound(sColumnTitles)) = column.HeaderText
                Next
            Next
        Else
            'Add the tab(s) and define the column headers for each tab
            For I As Integer = iTabs To 1 Step -1
                oExcel.AddSheet(CStr(I), True)
                For X As Integer = 0 To UBound(sColumnTitles)
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, X + 1) = sColumnTitles(X)
                    oExcel.MyWorkBook.Sheets(CStr(I)).Cells(1, X + 1).Font.Bold = True
                    oExcel.ColorInterior(1, (X + 1).ToString, 15)
                Next
            Next
        End If

        'Data Entry
        Dim iRow As Integer = 1
        Dim iTab As Integer = 1
        Dim iTotalRows As Integer = 1
        For Each dr As DataGridViewRow In dgv.Rows
            If iRow Mod 65000 = 0 Then
                iRow = 1
                iTab += 1
            End If
            iTotalRows += 1
            iRow += 1

            'If the user press the exit button, leave
            Application.DoEvents()
            If Form1.btnExit.Text = "Exit" Then Exit For

            RaiseEvent clsDGV_to_XLS_Event("Row: " & (iTotalRows - 1).ToString & " of " & dgv.Rows.Count.ToString)

            Try
                For X As Integer = 0 To UBound(sColumnTitles)
                    oExcel.MyWorkBook.Sheets(CStr(iTab)).Cells(iRow, X + 1) = Convert.ToString(CellByHeader(dr, sColumnTitles(X)).Value)

                    ' iLinkOnColumn1 and iLinkOnColumn2 are zero-based positions in sColumnTitles,
                    ' not grid column indexes, and a negative value matches no X and adds no link.
                    ' The cell's text serves as both the address and the shown text.
                    If iLinkOnColumn1 = X Or iLinkOnColumn2 = X Then
                        oExcel.MyWorkBook.Sheets(CStr(iTab)).Hyperlinks.Add(Anchor:=oExcel.MyWorkBook.Sheets(CStr(iTab)).Cells(iRow, X + 1), Address:=Convert.ToString(CellByHeader(dr, sColumnTitles(X)).Value), TextToDisplay:=Convert.ToString(CellByHeader(dr, sColumnTitles(X)).Value))
                    End If
                Next X
            Catch ex As Exception
                Base.clsError.FormatErrorText(ex, "")
            End Try
        Next dr

        RaiseEvent clsDGV_to_XLS_Event("")
        oExcel.ExcelApp.Visible = True
        oExcel.Dispose()
        oExcel = Nothing
        MsgBox("Finished exporting to Excel.")
    End Sub

    ''' <summary>
    ''' The row's cell under the column whose header text is sHeaderText; titles are header texts,
    ''' which need not be the columns' names.
    ''' </summary>
    Private Shared Function CellByHeader(ByVal dr As DataGridViewRow, ByVal sHeaderText As String) As DataGridViewCell
        ' The first cell in the row's order whose column header matches wins, so among duplicate
        ' headers later columns are never reached.
        For Each oCell As DataGridViewCell In dr.Cells
            If oCell.OwningColumn.HeaderText = sHeaderText Then Return oCell
        Next
        ' Falls back to a lookup by column name; if no column has that name either, the indexer
        ' throws, and callers catch that per row.
        Return dr.Cells(sHeaderText)
    End Function

End Class
