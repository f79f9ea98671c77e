Imports Base

''' <summary>
''' Each test gets its own folder, and MAIL_OUTBOX points there so the messages Send_Mail writes
''' land in it and Dispose removes them with everything else.
''' </summary>
Public Class ExcelAndMailTests
    Implements IDisposable

    Private ReadOnly m_sFolder As String = Path.Combine(Path.GetTempPath(), "ExcelAndMailTests_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_sFolder)
        Environment.SetEnvironmentVariable("MAIL_OUTBOX", m_sFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_sFolder, True)
    End Sub

    ''' <summary>
    ''' Every column is text, and Qty "007" has a leading zero that must survive the export, so the
    ''' values have to be stored as text.
    ''' </summary>
    Private Shared Function Parts() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Columns.Add("Qty")
        dt.Rows.Add("Bracket", "007")
        dt.Rows.Add("Bolt", "12")
        dt.Rows.Add("Washer", "30")
        Return dt
    End Function

    ''' <summary>
    ''' Exports the table into a file and opens that file again through clsExcel; lEvents gets the
    ''' export's progress.
    ''' </summary>
    Private Function ExportAndOpen(ByVal sTitles() As String, ByVal lEvents As List(Of String)) As Object
        Dim sFile As String = Path.Combine(m_sFolder, "parts.xls")
        ' The event is shared, so the handler is removed in Finally; otherwise a failed export
        ' would leave the list subscribed for later exports.
        Dim oHandler As New clsDataTable_To_XLS.DataTableToXLSEventEventHandler(AddressOf lEvents.Add)
        AddHandler clsDataTable_To_XLS.DataTableToXLSEvent, oHandler
        Try
            clsDataTable_To_XLS.WriteDataTableToXLS_COM(Parts(), sTitles, sFile)
        Finally
            RemoveHandler clsDataTable_To_XLS.DataTableToXLSEvent, oHandler
        End Try
        Dim oExcel As New clsExcel
        Assert.True(oExcel.StartExcel(False, False, False))
        ' Assigning the file's path opens it as MyWorkBook, and the export's data is expected on
        ' the sheet named "1".
        oExcel.MyWorkBook = sFile
        Return oExcel.MyWorkBook.Sheets("1")
    End Function

    <Fact>
    Public Sub WriteDataTableToXLS_COM_WritesColumnNamesAndRows()
        Dim lEvents As New List(Of String)
        Dim oSheet As Object = ExportAndOpen(Nothing, lEvents)
        Assert.Equal("Name", oSheet.Cells(1, 1).Value)
        ' Without titles the header row holds the column names, bold with colour index 15, while
        ' data rows are not bold.
        Assert.True(oSheet.Cells(1, 2).Font.Bold)
        Assert.Equal(15, oSheet.Cells(1, 2).Interior.ColorIndex)
        Assert.Equal("007", oSheet.Cells(2, 2).Value)
        Assert.Equal("Washer", oSheet.Cells(4, 1).Value)
        Assert.False(oSheet.Cells(4, 1).Font.Bold)
        ' One progress event per row, then a closing message: 3 rows give 4 events.
        Assert.Equal({"Row: 1 of 3", "Row: 2 of 3", "Row: 3 of 3", "Finished exporting to Excel."}, lEvents)
    End Sub

    <Fact>
    Public Sub WriteDataTableToXLS_COM_WritesColumnTitlesInTheirOrder()
        Dim lEvents As New List(Of String)
        ' The titles choose the columns and their order, so Qty lands in column A.
        Dim oSheet As Object = ExportAndOpen({"Qty", "Name"}, lEvents)
        Assert.Equal("Qty", oSheet.Cells(1, 1).Value)
        Assert.True(oSheet.Cells(1, 2).Font.Bold)
        Assert.Equal("12", oSheet.Cells(3, 1).Value)
        Assert.Equal("Bolt", oSheet.Cells(3, 2).Value)
        ' Column 3 stays empty; appending "" turns an empty cell's Nothing into a string.
        Assert.Equal("", oSheet.Cells(1, 3).Value & "")
        Assert.Equal(4, lEvents.Count)
    End Sub

    <Fact>
    Public Sub WriteDataTableToXLS_COM_FormatsTheColumnsOfEverySheetAsText()
        Dim dt As DataTable = Parts()
        For i As Integer = 1 To 65000
            ' With 3 + 65,000 rows, four column-format lines are expected, two columns on each of
            ' two sheets.
            dt.Rows.Add("Part" & i, "0" & i)
        Next
        Dim sFile As String = Path.Combine(m_sFolder, "many.xls")
        clsDataTable_To_XLS.WriteDataTableToXLS_COM(dt, Nothing, sFile)
        ' The stand-in saves each sheet's column formats under its "Sheet" line.
        Dim sLines() As String = File.ReadAllLines(sFile)
        Assert.Equal(4, sLines.Count(Function(s) s.StartsWith("Column" & vbTab) And s.EndsWith(vbTab & "%40")))
    End Sub

    <Fact>
    Public Sub WriteDataTableToXLS_COM_HandsExcelBackWhenATitleIsNoColumn()
        ' Price is not a column, so the export throws, and afterwards Excel must be visible and
        ' interactive again.
        Assert.Throws(Of ArgumentException)(Sub() clsDataTable_To_XLS.WriteDataTableToXLS_COM(Parts(), {"Price"}, Path.Combine(m_sFolder, "price.xls")))
        Dim oExcel As Object = CreateObject("Excel.Application")
        Assert.True(oExcel.Visible)
        Assert.True(oExcel.Interactive)
    End Sub

    <Fact>
    Public Sub WriteDataTableToXLS_COM_LeavesTheUsersOwnExcelOpen()
        ' A process named excel stands for the Excel the user already runs, with a workbook open.
        Dim sProgram As String = Path.Combine(m_sFolder, "excel")
        ' A copy of sleep under the name excel runs for 60 seconds; Kill and WaitForExit in
        ' Finally end it even when an assertion fails.
        File.Copy("/bin/sleep", sProgram)
        Using oUsersExcel As Process = Process.Start(sProgram, "60")
            Try
                Dim oExcel As Object = CreateObject("Excel.Application")
                Dim oUsersBook As Object = oExcel.Workbooks.Add()
                clsDataTable_To_XLS.WriteDataTableToXLS_COM(Parts(), Nothing, Path.Combine(m_sFolder, "parts.xls"))
                ' The workbook opened before the export must still be among Excel's workbooks
                ' afterwards.
                Assert.Contains(oUsersBook, Enumerable.Range(1, oExcel.Workbooks.Count).Select(Function(i) oExcel.Workbooks(i)))
                Assert.True(oExcel.Visible)
            Finally
                oUsersExcel.Kill()
                oUsersExcel.WaitForExit()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConnectToExcel_ReadColumnReadsASavedWorkbook()
        Dim sFile As String = Path.Combine(m_sFolder, "names.xls")
        Dim oExcel As New clsExcel
        Assert.True(oExcel.StartExcel(False, True, False))
        oExcel.AddSheet("Names", True)
        For i As Integer = 1 To 3
            ' Block1 to Block3 go into column B, and text is put in column A at row 5.
            oExcel.MyWorkBook.Sheets("Names").Cells(i, 2) = "Block" & i
        Next
        oExcel.MyWorkBook.Sheets("Names").Cells(5, 1) = "Other column"
        Assert.True(oExcel.SaveAs(sFile))
        oExcel.CloseWorkbook(False)

        Dim oRunning As New clsExcel
        Assert.Equal(1, oRunning.ConnectToExcel(True, True, True, True))
        oRunning.MyWorkBook = sFile
        oRunning.MySheet = "Names"
        Dim dt As New DataTable
        ' Only column B's three values are read; the column A text never appears.
        oRunning.ReadColumn("B", dt, 0, 0)
        Assert.Equal({"Block1", "Block2", "Block3"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        ' Column 27 comes after the 26 single letters, so it is AA.
        Assert.Equal("AA", oRunning.ColumnLetter(27))
        oRunning.EnsureProcessKilled(IntPtr.Zero, oRunning.ExcelApp.Caption)
    End Sub

    <Fact>
    Public Sub Send_Mail_PutsRecipientsAndAttachmentInTheOutbox()
        Dim sAttachment As String = Path.Combine(m_sFolder, "list.txt")
        File.WriteAllText(sAttachment, "parts")
        ' Recipients are given as one semicolon-separated list, and Nothing is returned on
        ' success.
        Assert.Null(New clsOutlookRedemption().Send_Mail("a@example.com;b@example.com", "c@example.com", "", "Parts", "Attached.", sAttachment))
        Dim sMail As String = File.ReadAllText(Directory.GetFiles(m_sFolder, "Mail_*.txt").Single)
        Assert.Contains("To: a@example.com; b@example.com", sMail)
        Assert.Contains("CC: c@example.com", sMail)
        Assert.Contains("Subject: Parts", sMail)
        Assert.Contains("Attachments: " & sAttachment, sMail)
        Assert.EndsWith("Attached.", sMail)
    End Sub

    <Fact>
    Public Sub Send_Mail_ReturnsTheErrorOfAMissingAttachment()
        ' A missing attachment comes back as the returned exception rather than being thrown, and
        ' no message file is written.
        Dim ex As Exception = New clsOutlookRedemption().Send_Mail("a@example.com", "", "", "Parts", "", Path.Combine(m_sFolder, "missing.txt"))
        Assert.IsType(Of FileNotFoundException)(ex)
        Assert.Empty(Directory.GetFiles(m_sFolder, "Mail_*.txt"))
    End Sub

End Class
