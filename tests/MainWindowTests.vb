Imports System.Windows.Forms
Imports Batch_Plot_DWG

' The tests share My.Settings and the stand-ins' process-wide state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window as the program starts it (Form1's default instance, with its Load), beside the
''' AutoCAD stand-in, inside a fresh trial.
''' </summary>
<Collection("AutoCAD")>
Public Class MainWindowTests

    Private Shared Function StartMainWindow() As Form1
        ' The default instance runs Load on Show; once closed, the next call gets a fresh
        ' instance, which WindowSettings relies on.
        Dim oForm As Form1 = Global.Batch_Plot_DWG.My.MyProject.Forms.Form1
        oForm.Show()
        Return oForm
    End Function

    <Fact>
    Public Sub Start_FillsThePlotListsAndShowsRegister()
        Dim oForm As Form1 = StartMainWindow()
        Try
            ' Load fills the device list and the paper list.
            Assert.Contains("DWG To PDF.pc3", oForm.cboPlotDevice.Items.Cast(Of Object).Select(Function(o) o.ToString))
            Assert.NotEmpty(oForm.cboPaper.Items)
            Assert.True(LicenseState.lZileramase > 0)
            Assert.True(oForm.btnr.Visible)
            Assert.Equal("Exit", oForm.btnExit.Text)
        Finally
            oForm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Closes each message box the code shows (MsgBox waits for a click), counting them.
    ''' </summary>
    Private Class MessageBoxCloser
        Implements IDisposable
        ''' <summary>
        ''' Enabled on creation, it ticks every 100 ms on the UI thread, which a modal message box
        ''' keeps pumping, so boxes close while the click that showed them is still running.
        ''' </summary>
        Private WithEvents m_oTimer As New Timer With {.Interval = 100, .Enabled = True}
        Public iClosed As Integer

        Private Sub m_oTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oTimer.Tick
            ' OpenForms is copied with ToList because closing a form changes the collection during
            ' the loop.
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                If frm.GetType.Name.Contains("MessageBox") Then
                    iClosed += 1
                    frm.Close()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_oTimer.Dispose()
        End Sub
    End Class

    <Fact>
    Public Sub WrongKey_IsRefused()
        Dim oForm As Form1 = StartMainWindow()
        Try
            Using frmLicense As New LicenseForm, oCloser As New MessageBoxCloser
                frmLicense.Show()
                ' A text encrypted from a different machine string is entered.
                frmLicense.txtl.Text = LicenseState.SymmCrypto.e("not this machine", LicenseState.chd)
                frmLicense.btnv.PerformClick()
                ' Refusal shows exactly one message box and leaves the form open.
                Assert.Equal(1, oCloser.iClosed)
                Assert.True(frmLicense.Visible)
            End Using
            Assert.Equal("", LicenseState.c)
            Assert.True(oForm.btnr.Visible)
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ResultsGrid_IsExportedToExcel()
        Dim oForm As Form1 = StartMainWindow()
        Try
            Dim dt As New DataTable
            dt.Columns.Add("Path and File Name")
            dt.Columns.Add("Status")
            dt.Rows.Add("A.dwg", "Read OK.")
            dt.Rows.Add("B.dwg", "File not found.")
            oForm.UserDGV1_BatchResults.DataGridView1.DataSource = dt
            ' The cells are found under their column's header text, which may differ from its name.
            oForm.UserDGV1_BatchResults.DataGridView1.Columns("Status").HeaderText = "Result"
            Using oCloser As New MessageBoxCloser
                oForm.UserDGV1_BatchResults.btnExportToExcel.PerformClick()
                ' The export ends with one message box, and the caption stays "Exit".
                Assert.Equal(1, oCloser.iClosed)
            End Using
            ' The exported workbook stays active in Excel; its sheet "1" holds header, rows and
            ' formats.
            Dim oSheet As Object = CreateObject("Excel.Application").ActiveWorkbook.Sheets("1")
            Assert.Equal("Result", oSheet.Cells(1, 2).Value)
            Assert.True(oSheet.Cells(1, 2).Font.Bold)
            Assert.Equal("File not found.", oSheet.Cells(3, 2).Value)
            Assert.Equal("Exit", oForm.btnExit.Text)
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WindowSettings_AreKeptToTheNextStart()
        Dim oForm As Form1 = StartMainWindow()
        ' Random values ensure that a value saved by an earlier run cannot make the test pass.
        Dim sOffset As String = New Random().Next(1, 1000).ToString
        Dim oSize As New Drawing.Size(920 + New Random().Next(60), 700)
        Dim bCenter As Boolean = Not oForm.chkCenterPlot.Checked
        ' Mod wraps the next tab back to 0 after the last one.
        Dim iJob As Integer = (oForm.tabJobs.SelectedIndex + 1) Mod oForm.tabJobs.TabCount
        oForm.Size = oSize
        oForm.txtPlotOffset_X.Text = sOffset
        oForm.chkCenterPlot.Checked = bCenter
        oForm.tabJobs.SelectedIndex = iJob
        ' Closing stores the settings in My.Settings, which the next start reads back.
        oForm.Close()

        oForm = StartMainWindow()
        Try
            Assert.Equal(oSize, oForm.Size)
            Assert.Equal(sOffset, oForm.txtPlotOffset_X.Text)
            Assert.Equal(bCenter, oForm.chkCenterPlot.Checked)
            Assert.Equal(iJob, oForm.tabJobs.SelectedIndex)
        Finally
            oForm.Close()
        End Try
    End Sub

End Class
