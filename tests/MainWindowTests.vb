Imports System.Windows.Forms
Imports Batch_Plot_DWG

''' <summary>
''' The main window as the program starts it (Form1's default instance, with its Load), beside the
''' AutoCAD stand-in, inside a fresh trial.
''' </summary>
<Collection("AutoCAD")>
Public Class MainWindowTests

    Private Shared Function StartMainWindow() As Form1
        Dim oForm As Form1 = Global.Batch_Plot_DWG.My.MyProject.Forms.Form1
        oForm.Show()
        Return oForm
    End Function

    <Fact>
    Public Sub Start_FillsThePlotListsAndShowsRegister()
        Dim oForm As Form1 = StartMainWindow()
        Try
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
    ''' LicenseForm's Validate ends in a MsgBox either way, so the check it makes is run here on the
    ''' typed key instead of the click: the key is refused, none is saved, btnr stays.
    ''' </summary>
    <Fact>
    Public Sub WrongKey_IsRefused()
        Dim oForm As Form1 = StartMainWindow()
        Try
            Using frmLicense As New LicenseForm
                frmLicense.txtl.Text = "0000-1111-2222-3333"
                Assert.Equal("", LicenseState.c)
                Assert.NotEqual(LicenseState.hs, LicenseState.SymmCrypto.d(frmLicense.txtl.Text, LicenseState.chd))
            End Using
            Assert.True(oForm.btnr.Visible)
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WindowSettings_AreKeptToTheNextStart()
        Dim oForm As Form1 = StartMainWindow()
        Dim sOffset As String = New Random().Next(1, 1000).ToString
        Dim oSize As New Drawing.Size(920 + New Random().Next(60), 700)
        Dim bCenter As Boolean = Not oForm.chkCenterPlot.Checked
        Dim iJob As Integer = (oForm.tabJobs.SelectedIndex + 1) Mod oForm.tabJobs.TabCount
        oForm.Size = oSize
        oForm.txtPlotOffset_X.Text = sOffset
        oForm.chkCenterPlot.Checked = bCenter
        oForm.tabJobs.SelectedIndex = iJob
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
