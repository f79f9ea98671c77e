Imports System.Collections.Specialized
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Imports Base
Imports Base.Business

''' <summary>
''' A business object as a caller of Base writes one: a table name and the ODBC data access class.
''' </summary>
Public Class CustomerData
    Inherits BusinessObject

    ''' <summary>
    ''' The data access class is named by a string, and GetCustomers relies on TableName to pick the
    ''' table that GetDataSet reads.
    ''' </summary>
    Public Sub New(ByVal sConnectionString As String)
        MyBase.New(sConnectionString, "DataAccessOdbc")
        TableName = "Customer"
    End Sub

    Public Function GetCustomers() As DataSet
        Return GetDataSet()
    End Function
End Class

Public Class CustomerRule
    Inherits BusinessRule

    Public Sub New()
        ' The entry is the field, then the name shown to the user: an empty Name gives "Customer
        ' name is a required field", which the test below checks.
        RequiredFields.Add("Name, Customer name")
    End Sub
End Class

Public Class DataAccessOdbcTests

    Private ReadOnly m_oCustomers As CustomerData
    ''' <summary>
    ''' xUnit makes a new instance for each Fact, so each test gets its own database file and its
    ''' own starting row.
    ''' </summary>
    Private ReadOnly m_sDb As String = Path.Combine(Path.GetTempPath(), "base_" & Guid.NewGuid.ToString("N") & ".db")

    Public Sub New()
        m_oCustomers = New CustomerData("Driver=SQLite3;Database=" & m_sDb)
        ' Each test starts from one row, ID 1 named Ann.
        m_oCustomers.ExecuteNonQuery("CREATE TABLE Customer (ID INTEGER PRIMARY KEY, Name VARCHAR(50))")
        m_oCustomers.ExecuteNonQuery("INSERT INTO Customer (ID, Name) VALUES (1, 'Ann')")
    End Sub

    <Fact>
    Public Sub ReadsChangesAndSavesUnlessARuleIsBroken()
        Dim ds As DataSet = m_oCustomers.GetCustomers()
        ds.Tables(0).Rows(0)("Name") = "Bob"
        ' One changed row, so SaveDataSet reports 1.
        Assert.Equal(1, m_oCustomers.SaveDataSet(ds))
        Assert.Equal("Bob", m_oCustomers.GetCustomers().Tables(0).Rows(0)("Name"))

        m_oCustomers.BusinessRuleObject = New CustomerRule
        ds = m_oCustomers.GetCustomers()
        ds.Tables(0).Rows(0)("Name") = ""
        ' With the rule broken nothing is written: the result is -1 and the database still holds
        ' Bob.
        Assert.Equal(-1, m_oCustomers.SaveDataSet(ds))
        Assert.Contains("Customer name is a required field", m_oCustomers.BusinessRuleObject.BrokenRules.Cast(Of String))
        Assert.Equal("Bob", m_oCustomers.GetCustomers().Tables(0).Rows(0)("Name"))

        ' Every row is checked, a new one after the first too, and a deleted row is skipped.
        ds = m_oCustomers.GetCustomers()
        ' The new row with an empty Name comes after a valid one, so the save fails only if rows
        ' past the first are checked too.
        ds.Tables(0).Rows.Add(2, "")
        Assert.Equal(-1, m_oCustomers.SaveDataSet(ds))
        ds.Tables(0).Rows(1)("Name") = "Cy"
        ds.Tables(0).Rows(0).Delete()
        ' The count is 2: the insert of Cy and the delete of row 1. The deleted row's old values
        ' are not checked against the rule.
        Assert.Equal(2, m_oCustomers.SaveDataSet(ds))
        Assert.Equal("Cy", m_oCustomers.GetCustomers().Tables(0).Rows.Cast(Of DataRow).Single()("Name"))
        ' Any connection left open by the saves above would keep the file open and make this count
        ' above 0.
        Assert.Equal(0, OpenHandles())
    End Sub

    ''' <summary>
    ''' The libc readlink returns the byte length of the link target, or -1 on failure.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function readlink(ByVal sPath As String, ByVal bBuffer() As Byte, ByVal iSize As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' How many of this process's open files are the database: each connection left open holds one.
    ''' </summary>
    Private Function OpenHandles() As Integer
        Dim bBuffer(4095) As Byte
        ' Each entry under /proc/self/fd is a link to an open file. The target is not
        ' null-terminated, so only the returned length is decoded, and a failure (-1) is clamped
        ' to 0, which gives an empty string.
        Return Directory.GetFiles("/proc/self/fd").Count(Function(s) System.Text.Encoding.UTF8.GetString(bBuffer, 0, Math.Max(0, readlink(s, bBuffer, New IntPtr(bBuffer.Length)).ToInt32)) = m_sDb)
    End Function

    <Fact>
    Public Sub ExecutesWithParametersAndCountsWithScalar()
        ' The three arrays run in parallel: name, type and value of each ? in turn. The apostrophe
        ' in O'Neil goes in as a parameter, so it needs no doubling here.
        Assert.Equal(1, m_oCustomers.ExecuteNonQuery("INSERT INTO Customer (ID, Name) VALUES (?, ?)", {"ID", "Name"}, {OleDbType.Integer, OleDbType.VarChar}, {"2", "O'Neil"}))
        ' The expected counts are Long: the assertion compares both type and value, so a count
        ' returned as another numeric type would fail it.
        Assert.Equal(2L, m_oCustomers.ExecuteScalar("SELECT COUNT(*) FROM Customer"))
        ' In literal SQL the apostrophe must be doubled.
        Assert.Equal(1L, m_oCustomers.ExecuteScalar("SELECT COUNT(*) FROM Customer WHERE Name = 'O''Neil'"))
        Assert.Equal(0, OpenHandles())

        ' A failed scalar query gives 0 and its error goes to the log.
        Dim sTable As String = "Missing_" & Guid.NewGuid.ToString("N")
        ' A unique table name makes sure the log line found below comes from this call, even
        ' though the log file is shared by all runs.
        Assert.Equal(0L, m_oCustomers.ExecuteScalar("SELECT COUNT(*) FROM " & sTable))
        Assert.Contains(sTable, File.ReadAllText(clsLogToFile.Get_LogPathAndFileName()))
    End Sub

    <Fact>
    Public Sub TransactionsCommitAllOrRollBackAll()
        ' Both statements succeed, so the result is 2 and both are committed.
        Assert.Equal(2, m_oCustomers.ExecuteNonQueryTransactions({"INSERT INTO Customer (ID, Name) VALUES (2, 'Cy')", "UPDATE Customer SET Name = 'Di' WHERE ID = 1"}))
        ' The second insert repeats primary key 1 and fails, so the result is -1 and Ed's row is
        ' rolled back with it. The count of 2 below shows this.
        Assert.Equal(-1, m_oCustomers.ExecuteNonQueryTransactions({"INSERT INTO Customer (ID, Name) VALUES (3, 'Ed')", "INSERT INTO Customer (ID, Name) VALUES (1, 'Duplicate')"}))
        Assert.Equal(2L, m_oCustomers.ExecuteScalar("SELECT COUNT(*) FROM Customer"))
        Assert.Equal(1L, m_oCustomers.ExecuteScalar("SELECT COUNT(*) FROM Customer WHERE Name = 'Di'"))
    End Sub

End Class

Public Class LogAndSettingsTests

    <Fact>
    Public Sub LogsEachKindOfEntryAndFormattedErrors()
        Dim sStamp As String = Guid.NewGuid.ToString("N")
        For Each iTitle As clsLogToFile.Title In [Enum].GetValues(GetType(clsLogToFile.Title))
            ' Each message is the stamp plus the title's name, so each kind of entry can be found
            ' in the shared log.
            Assert.True(clsLogToFile.WriteToErrorLog(iTitle, sStamp & iTitle.ToString, ""))
        Next
        ' The exception is never thrown. It is only formatted, and the asserts below find its type
        ' and message in the log.
        clsError.FormatErrorText(New InvalidOperationException("broken " & sStamp))

        Dim sLog As String = File.ReadAllText(clsLogToFile.Get_LogPathAndFileName())
        For Each iTitle As clsLogToFile.Title In [Enum].GetValues(GetType(clsLogToFile.Title))
            Assert.Contains(sStamp & iTitle.ToString, sLog)
        Next
        Assert.Contains("Log Type: Start Program", sLog)
        Assert.Contains("Log Type: End", sLog)
        Assert.Contains("Type: System.InvalidOperationException", sLog)
        Assert.Contains("broken " & sStamp, sLog)
    End Sub

    <Fact>
    Public Sub FormSettingsAndTablesComeBack()
        ' With nothing stored yet, a form keeps the location and size it was made with.
        Dim frmNew As New Form With {.Name = "frmFirstLoadTest", .Location = New Point(30, 40), .Size = New Size(500, 400)}
        Dim oNewSettings As New clsMainFormSettings
        oNewSettings.LoadFormSettings(frmNew)
        Assert.Equal(New Rectangle(30, 40, 500, 400), frmNew.Bounds)

        Dim frm As New Form With {.Name = "frmSettingsTest"}
        Dim chk As New CheckBox With {.Name = "chkSettingsTest", .Checked = False}
        Dim txt As New TextBox With {.Name = "txtSettingsTest", .Text = "kept text"}
        Dim cbo As New ComboBox With {.Name = "cboSettingsTest", .Text = "kept choice"}
        Dim tab As New TabControl With {.Name = "tabSettingsTest"}
        tab.TabPages.Add("One")
        tab.TabPages.Add("Two")
        frm.Controls.AddRange({chk, txt, cbo, tab})
        tab.SelectedIndex = 1

        Dim oSettings As New clsMainFormSettings
        ' The values saved here are changed right after, so LoadFormSettings must put each saved
        ' one back.
        oSettings.SaveFormSettings(frm)
        chk.Checked = True
        txt.Text = ""
        cbo.Text = ""
        tab.SelectedIndex = 0
        oSettings.LoadFormSettings(frm)
        ' False was saved, so loading overrides the True set after saving.
        Assert.False(chk.Checked)
        Assert.Equal("kept text", txt.Text)
        Assert.Equal("kept choice", cbo.Text)
        Assert.Equal(1, tab.SelectedIndex)

        Dim dt As New DataTable("tblSettingsTest")
        dt.Columns.Add("Name")
        dt.Rows.Add("row one")
        oSettings.SaveDtToResource(dt)
        ' An empty table with the same name and no columns: reading Name back shows that both the
        ' columns and the rows are restored.
        Dim dtBack As New DataTable("tblSettingsTest")
        oSettings.GetDtFromResource(dtBack)
        Assert.Equal("row one", dtBack.Rows(0)("Name"))

        ' True on this user's first read only (the test run may not be the first on this machine).
        Dim bFirstRun As Boolean = oSettings.FirstRunOnThisPC
        ' The first read only gets past a possible True; whatever it gave, a second read must be
        ' False.
        Assert.False(oSettings.FirstRunOnThisPC)
    End Sub

End Class

Public Class UtilTests

    <Fact>
    Public Sub GradientBecomesTheBackground()
        Dim pnl As Control = New Panel With {.Width = 40, .Height = 20}
        ' The gradient is drawn into a background image the size of the control.
        clsGradients.PaintControl(pnl, Color.White, Color.Blue)
        Assert.Equal(New Size(40, 20), pnl.BackgroundImage.Size)
        Dim pnlCollapsed As Control = New Panel With {.Width = 0, .Height = 0}
        ' A Bitmap cannot have zero width or height, so a collapsed control gets a 1 by 1 image.
        clsGradients.PaintControl(pnlCollapsed, Color.White, Color.Blue)
        Assert.Equal(New Size(1, 1), pnlCollapsed.BackgroundImage.Size)
    End Sub

    <Fact>
    Public Sub RoundsFormatsAndHandlesArrays()
        Assert.Equal(2.35, clsUtil.dRound(2.345, 2))
        ' With no digit count, -1.5 rounds to the whole number -2.0.
        Assert.Equal(-2.0, clsUtil.dRound(-1.5))
        ' The result is the smallest multiple of 5 not below 7: 10.
        Assert.Equal(10.0, clsUtil.CeilingMultiplier(7, 5))

        Dim dDate As New DateTime(2024, 3, 5, 14, 7, 9)
        Assert.Equal("2024-03-05", clsUtil.Date_yyyy_MM_dd(dDate))
        Assert.Equal("2024-03-05 14:07:09", clsUtil.Date_yyyy_MM_dd_HH_m_ss(dDate))
        Assert.Equal("05-03-24", clsUtil.Date_dd_MM_yy(dDate))
        Assert.Equal("03052024", clsUtil.DateMMddyyyy(dDate))
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE uses a dot as its date separator. The results still use slashes or no separator at
        ' all, so these formats do not follow the thread culture. Finally restores the culture so
        ' that later tests are not affected.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal("03/05/2024", clsUtil.Date_dd__MM__yyyy(dDate))
            Assert.Equal("03052024", clsUtil.DateMMddyyyy(dDate))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try

        ' A string of only a space counts as empty and is removed.
        Assert.Equal({"a", "b"}, clsUtil.RemoveEmptyStringInArray({"a", " ", "b"}))
        Assert.Equal({"a", "b"}, clsUtil.DistinctStringInArray({"a", "b", "a"}))
        Dim bDuplicates() As Boolean = Nothing
        ' Results come back through the ByRef array: the first "a" is False and its repeat is
        ' True.
        clsUtil.MarkDuplicatesInArrray({"a", "b", "a"}, bDuplicates)
        Assert.Equal({False, False, True}, bDuplicates)

        Assert.Equal("dir/", clsUtil.Path_FixTrailingSeparator("dir", "/"))
        ' A separator is added only when it is missing.
        Assert.Equal("dir/", clsUtil.Path_FixTrailingSeparator("dir/", "/"))
        Dim sBase As String = Path.Combine(Path.GetTempPath(), "unique_" & Guid.NewGuid.ToString("N"))
        ' While no file exists under the base name, the name comes back unchanged and without the
        ' extension. Once sBase.txt exists, the next free name is sBase1.
        Assert.Equal(sBase, clsUtil.Find_Unique_FileName(sBase, ".txt"))
        File.WriteAllText(sBase & ".txt", "")
        Assert.Equal(sBase & "1", clsUtil.Find_Unique_FileName(sBase, ".txt"))
    End Sub

End Class
