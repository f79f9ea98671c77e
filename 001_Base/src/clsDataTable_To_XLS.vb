Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Windows.Forms
Public Class clsDataTable_To_XLS


#Region "Declarations"
    ''' <summary>
    ''' Shared, so a handler receives progress from every export. It gets row progress, then a final
    ''' message.
    ''' </summary>
    Public Shared Event DataTableToXLSEvent(ByVal Text As String)
#End Region
#Region "Public Functions"

    Public Shared Sub WriteDataTableToXLS_COM(ByRef dt As DataTable, Optional sColumnTitles() As String = Nothing, Optional ByVal sFilePathAndName As String = "", Optional ByVal bCloseWorkbook As Boolean = True, Optional ByVal bCloseExcel As Boolean = True)
        '*****************************************************************************************'
        '* Purpose: Accepts a datatable and output the data to an Excel sheet (COM Automation)
        '*
        '* Inputs:
        '*     ByRef dt: The datatable object to print from.
        '*     Optional sColumnTitles(): Array of titles for each column in the datatable. 
        '*        If nothing is provided, the columns names will be used.
        '*     Optional sFilePathAndName: If documented, the XLS file will be saved as specified
        '*     Optional bCloseWorkbook: If saved at end, the workbook will be closed if this is true
        '*     Optional bCloseExcel: If saved at end, the Excel session will be closed if this is true
        '*
        '* Returns: Nothing
        '*
        '* Notes: *Top row in spreadhseet will be bolded for the headings.
        '*        *Columns that contain numbers will be formatted as text.  It is up to the user
        '*        to resave a column with numbers as numeric if desired.
        '*****************************************************************************************'
        Dim objExcel As clsExcel = New clsExcel()

        Dim iPage As Integer
        Dim iRowCounter As Integer
        Dim iRowTotalCount As Integer
        Dim dtRow As DataRow
        Dim dtCol As DataColumn
        Dim objCurrentSheet As Object
        Dim x As Integer
        Dim y As Integer
        Dim iProcessCount As Integer

        ' The count decides whether to attach to a running Excel or start one. More than one
        ' running instance stops the export.
        iProcessCount = objExcel.IsProcessRunning("excel")
        If iProcessCount > 1 Then
            MsgBox("You have multiple Excel sessions open!" & vbNewLine & "Please close the extra Excel sessions and try again!")
            Exit Sub
        ElseIf iProcessCount = 1 Then
            If objExcel.ConnectToExcel(True, False, True, True) = False Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
            objExcel.AddWorkbook()
        ElseIf iProcessCount = 0 Then
            Application.DoEvents()
            If objExcel.StartExcel(True, False, True) = False Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
        End If
        ' Excel stays hidden while it is filled and is shown again below only if it is left open.
        objExcel.ExcelApp.Visible = False

        Try
            'Figure out how many pages the data must be split into.  Only 65,000 rows can be on each sheet
            ' The heading takes one of them, so a sheet holds 64,999 data rows.
            iPage = Int((dt.Rows.Count - 1) / 64999) + 1

            ' 0 rows gives 0 and is raised to 1 sheet. For example, 64,999 rows give 1 sheet and
            ' 100,000 rows give 2 sheets.
            If iPage < 1 Then
                iPage = 1
            End If

            'Use headings from datatable columns if there are no titles for the XLS columns
            If sColumnTitles Is Nothing Then
                ' Sheets are added from the highest number down to 1. The loop leaves iPage at 0,
                ' which is why it is reset before the rows are written.
                For iPage = iPage To 1 Step -1
                    Call objExcel.AddSheet(iPage, True)
                    ' The titles are rebuilt from the column names on every pass. Each pass ends with
                    ' one entry per column.
                    ReDim Preserve sColumnTitles(0)
                    y = 0
                    For Each dtCol In dt.Columns
                        y += 1
                        ' Sheets are looked up with their page number as the name.
                        objExcel.MyWorkBook.Sheets(iPage.ToString).Cells(1, y) = dtCol.ToString
                        objExcel.MyWorkBook.Sheets(iPage.ToString).Cells(1, y).Font.Bold = True
                        objExcel.ColorInterior(1, y.ToString, 15)
                        If y > 1 Then
                            ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                        End If
                        sColumnTitles(UBound(sColumnTitles)) = dtCol.ToString
                    Next
                Next
            Else
                For iPage = iPage To 1 Step -1
                    objExcel.AddSheet(iPage, True)
                    For x = 0 To UBound(sColumnTitles)
                        objExcel.MyWorkBook.Sheets(iPage.ToString).Cells(1, x + 1) = sColumnTitles(x)
                        objExcel.MyWorkBook.Sheets(iPage.ToString).Cells(1, x + 1).Font.Bold = True
                        objExcel.ColorInterior(1, (x + 1).ToString, 15)
                    Next
                Next
            End If
            ' Row 1 holds the headings, so data starts at row 2.
            iRowCounter = 1
            iPage = 1
            iRowTotalCount = 1
            objCurrentSheet = objExcel.MyWorkBook.Sheets(iPage.ToString)

            'Format all columns as text
            For x = 0 To UBound(sColumnTitles)
                ' The text format is set before any value is written so numeric strings stay as text.
                objCurrentSheet.Columns(objExcel.ColumnLetter(x + 1) & ":" & objExcel.ColumnLetter(x + 1)).NumberFormat = "@"
            Next


            For Each dtRow In dt.Rows
                ' The counter starts at 1 for the heading and is bumped before each write, so a sheet
                ' takes rows 2 to 65000, which is 64,999 data rows, before moving on.
                If iRowCounter Mod 65000 = 0 Then
                    iRowCounter = 1
                    iPage += 1
                    objCurrentSheet = objExcel.MyWorkBook.Sheets(iPage.ToString)
                    For x = 0 To UBound(sColumnTitles)
                        objCurrentSheet.Columns(objExcel.ColumnLetter(x + 1) & ":" & objExcel.ColumnLetter(x + 1)).NumberFormat = "@"
                    Next
                End If
                iRowTotalCount += 1
                iRowCounter = iRowCounter + 1
                ' Runs once per row so the form can repaint progress during long exports.
                Application.DoEvents()
                ' iRowTotalCount starts at 1, so subtracting 1 gives the 1-based number of the row
                ' being written.
                RaiseEvent DataTableToXLSEvent("Row: " & (iRowTotalCount - 1).ToString & " of " & dt.Rows.Count.ToString)
                For x = 0 To UBound(sColumnTitles)
                    ' Cells are filled by looking each title up as a DataTable column name, so custom
                    ' titles must match the column names exactly or the row indexer throws.
                    objCurrentSheet.Cells(iRowCounter, x + 1).Value = dtRow(sColumnTitles(x)).ToString
                Next

            Next

            'Autosize every column 
            With objCurrentSheet
                .Range(.Cells(1, 1), .Cells(1, UBound(sColumnTitles) + 1)).EntireColumn.AutoFit()
            End With

            'Save as necessary
            If sFilePathAndName <> "" Then
                ' Alerts are off while saving so an overwrite prompt cannot block the save. They are
                ' restored straight after.
                objExcel.DisplayAlerts = False
                objExcel.SaveAs(sFilePathAndName)
                objExcel.DisplayAlerts = True
                If bCloseWorkbook Then
                    objExcel.CloseWorkbook(True)
                End If
                ' An Excel that was already running is the user's own, so it is handed back, not closed.
                If iProcessCount > 0 Then bCloseExcel = False
                If bCloseExcel Then
                    objExcel.EnsureProcessKilled(IntPtr.Zero, objExcel.ExcelApp.caption)
                End If
            End If
        Catch
            ' A failed fill leaves Excel open and hands it back to the user as it stands.
            bCloseExcel = False
            Throw
        Finally
            ' Excel is handed back to the user whenever it is not being closed or nothing was saved.
            If Not (bCloseExcel) Or sFilePathAndName = "" Then
                objExcel.ExcelApp.Visible = True
                objExcel.ExcelApp.Interactive = True
            End If
            objExcel.Dispose()
            objExcel = Nothing
        End Try

        RaiseEvent DataTableToXLSEvent("Finished exporting to Excel.")
    End Sub
    Public Shared Sub WriteDataTableToXLS_ODBC(ByRef dt As DataTable, Optional sColumnTitles() As String = Nothing)
        '*****************************************************************************************'
        '* Purpose: Accepts a datatable and output the data to an Excel sheet using ODBC
        '*
        '* Inputs:
        '*     ByRef dt: The datatable object to print from.
        '*     Optional sColumnTitles: Array of titles for each column in the datatable
        '*
        '* Returns: Nothing
        '*
        '* Notes: *ODBC driver must be installed when system compiled and running.
        '*        *ODBC usage is slower than direct COM Excel Automation.
        '*        *ODBC cannot be used from a 64-bit program as Excel ODBC objectis not available.
        '*        *Columns that contain numbers will be formatted as text.  It is up to the user
        '*        to resave a column with numbers as numeric if desired.
        '*****************************************************************************************'
        Dim odbcConnection As OdbcConnection
        Dim odbcCommand As OdbcCommand
        Dim sInsertSQL As String
        Dim ParamList As String
        Dim iRowCounter As Integer
        Dim iPage As Integer
        Dim iSheet As Integer
        Dim iRowTotalCount As Integer
        Dim dtRow As DataRow
        Dim dtCol As DataColumn
        Dim ConnString As String
        Dim UidString As String
        Dim PwdString As String
        Dim DriverString As String
        Dim DriverIdString As String
        Dim ReadOnlyString As String
        Dim DBQString As String
        Dim oSaveFileDialog As SaveFileDialog = New SaveFileDialog()
        Dim objExcel As clsExcel
        Dim x As Integer
        Dim sColumnList As String
        Dim sTableNumber As String
        Dim y As Integer

        oSaveFileDialog.Filter = "xls files (*.xls)|*.xls|All files (*.*)|*.*"
        oSaveFileDialog.FilterIndex = 2
        oSaveFileDialog.RestoreDirectory = True

        If oSaveFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' An empty name after OK ends the export before Excel is touched.
        If Len(oSaveFileDialog.FileName) < 1 Then Exit Sub

        'If the file does not have an xls extension, add it.
        If System.IO.Path.GetExtension(oSaveFileDialog.FileName).ToLower <> ".xls" Then
            oSaveFileDialog.FileName += ".xls"
        End If

        objExcel = New clsExcel

        If objExcel.ConnectToExcel(True, False, True, True) <> 1 Then
            If objExcel.StartExcel(True, False, True) = False Then
                MsgBox("Cannot start Excel!")
                Exit Sub
            End If
        End If

        If objExcel.AddWorkbook = False Then
            MsgBox("Cannot create new Excel file!")
            Exit Sub
        End If

        'Figure out how many pages the data must be split into.  Only 65,000 rows can be on each sheet
        iPage = Int(dt.Rows.Count / 65000) + 1

        If iPage < 1 Then
            iPage = 1
        End If

        'Use headings from datatable columns if there are no titles for the XLS columns
        If sColumnTitles Is Nothing Then
            ReDim Preserve sColumnTitles(0)
            y = 0
            For Each dtCol In dt.Columns
                y += 1
                If y > 1 Then
                    ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                End If
                sColumnTitles(UBound(sColumnTitles)) = dtCol.ToString
            Next

        End If

        '1. Craft the create string
        sColumnList = ""
        For x = 0 To UBound(sColumnTitles)
            sColumnList = sColumnList & "[" & sColumnTitles(x) & "],"
        Next
        ' Drops the trailing comma. For example, titles A and B give "[A],[B]".
        sColumnList = Mid(sColumnList, 1, Len(sColumnList) - 1)

        'Add the requeired number of sheets to the workbook
        For iSheet = iPage To 1 Step -1
            objExcel.AddSheet(iSheet, True)
            If sColumnTitles Is Nothing Then
                y = 0
                For Each dtCol In dt.Columns
                    y += 1
                    objExcel.MyWorkBook.Sheets(iSheet.ToString).Cells(1, y) = dtCol.ToString
                Next
            Else
                For y = 0 To UBound(sColumnTitles)
                    objExcel.MyWorkBook.Sheets(iSheet.ToString).Cells(1, y + 1) = sColumnTitles(y)
                Next
            End If
        Next

        ' The headings are saved into the file first because the Excel ODBC driver treats row 1 of
        ' each sheet as the column names that the INSERT's bracketed list refers to.
        If objExcel.SaveAs(oSaveFileDialog.FileName) = False Then Exit Sub
        objExcel.ExcelApp.Interactive = True
        ' The workbook is closed and its COM references are collected before the driver opens the
        ' same file.
        objExcel.CloseWorkbook(False)
        objExcel = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ConnString = ""
        DriverIdString = ""
        DBQString = oSaveFileDialog.FileName
        UidString = "UID=;"
        PwdString = "PWD=;"
        DriverString = "DRIVER={Microsoft Excel Driver (*.xls)};"
        DriverIdString = "DriverId=790;"
        ReadOnlyString = "ReadOnly=FALSE;"
        DBQString = "DBQ=" & DBQString
        odbcConnection = New OdbcConnection
        odbcConnection.ConnectionString = "Provider=MSDASQL.1;" & UidString & PwdString & ConnString & DriverString & DriverIdString & ReadOnlyString & DBQString

        ParamList = ""
        iRowCounter = 1

        '2.  Create the command
        Try
            odbcCommand = New OdbcCommand
            odbcConnection.Open()
            For Each dtRow In dt.Rows
                iRowTotalCount = iRowTotalCount + 1
                iRowCounter = iRowCounter + 1
                Application.DoEvents()
                RaiseEvent DataTableToXLSEvent("Row: " & iRowTotalCount.ToString & " of " & dt.Rows.Count.ToString)
                ' Gives the same split as the COM export. Counter 2 maps to sheet 1, 65000 to
                ' sheet 1, and 65001 to sheet 2.
                sTableNumber = CInt(Math.Ceiling(iRowCounter / 65000)).ToString
                ParamList = String.Empty
                ' One command is reused for every row, so last row's parameters are cleared first.
                odbcCommand.Parameters.Clear()
                For x = 0 To UBound(sColumnTitles)
                    ParamList = ParamList & "?,"
                    ' ODBC binds "?" markers by position, so parameters must be added in the same
                    ' order as sColumnList. Values go in as strings.
                    odbcCommand.Parameters.AddWithValue("@p" & x.ToString, dtRow(sColumnTitles(x)).ToString)
                Next

                ParamList = Mid(ParamList, 1, Len(ParamList) - 1)
                ' "[1$]" addresses the sheet named "1", so sheet names must stay equal to their
                ' page numbers.
                sInsertSQL = "INSERT INTO [TABLE_NAME$] (COLUMNS) VALUES (" & ParamList & ")"
                sInsertSQL = Replace(sInsertSQL, "TABLE_NAME", sTableNumber)
                sInsertSQL = Replace(sInsertSQL, "COLUMNS", sColumnList)

                odbcCommand.CommandText = sInsertSQL
                odbcCommand.Connection = odbcConnection
                odbcCommand.ExecuteNonQuery()
            Next
            odbcConnection.Close()
            RaiseEvent DataTableToXLSEvent("")
            'Show the file
            Call System.Diagnostics.Process.Start(oSaveFileDialog.FileName)

            'Make all column headings bold
            objExcel = New clsExcel
            ' The finished file is reopened through COM only to bold and shade the headings.
            If objExcel.ConnectToExcel(True, False, True, True) <> 1 Then
                If objExcel.StartExcel(True, False, True) = False Then
                    MsgBox("Cannot start Excel!")
                    Exit Sub
                End If
            End If

            For iSheet = iPage To 1 Step -1
                For x = 0 To UBound(sColumnTitles)
                    objExcel.MyWorkBook.Sheets(iSheet.ToString).Cells(1, x + 1).Font.Bold = True
                    objExcel.ColorInterior(1, (x + 1).ToString, 15)
                Next
            Next

            objExcel.ExcelApp.Interactive = True
            MsgBox("Finished exporting to Excel.")

        Catch ex As Exception
            clsError.FormatErrorText(ex, "")
        Finally
            ' Runs on success and on error. Close on a connection that is already closed does
            ' nothing.
            odbcConnection.Close()
        End Try

    End Sub

#End Region
End Class
