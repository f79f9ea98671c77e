Imports Base

''' <summary>
''' The main window: the drawings to work on, the job with its options, the results grid. The exit
''' button's caption is the stop flag of the running job: it reads "Stop" while a job runs, and a
''' click then sets it back to "Exit", which ends the job's loop.
''' </summary>
Public Class Form1

    Private m_cMainFormSettings As New clsMainFormSettings

#Region " Load and Close "

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.StartProg)
        m_cMainFormSettings.LoadFormSettings(Me)
        ' A first start finds no stored size, and Mono does not hold the window to MinimumSize.
        Me.Size = New Drawing.Size(Math.Max(Width, MinimumSize.Width), Math.Max(Height, MinimumSize.Height))
        If cboPlotArea.SelectedIndex < 0 Then cboPlotArea.SelectedIndex = AcPlotType.acLayout
        LicenseState.ex()
        CheckLicense()
        FillPlotLists()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' A running job is stopped first; the window closes on the next click.
        If btnExit.Text <> "Exit" Then
            btnExit.Text = "Exit"
            e.Cancel = True
            Exit Sub
        End If
        m_cMainFormSettings.SaveFormSettings(Me)
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.EndProg)
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExit.Click
        If btnExit.Text = "Exit" Then
            Me.Close()
        Else
            btnExit.Text = "Exit"
        End If
    End Sub

#End Region

#Region " Licence "

    ''' <summary>
    ''' btnr shows while no valid licence key is saved; past the grace period LicenseForm opens and
    ''' False is returned, so no job runs.
    ''' </summary>
    Private Function CheckLicense() As Boolean
        btnr.Visible = Not (LicenseState.c <> "" AndAlso LicenseState.SymmCrypto.d(LicenseState.c, LicenseState.chd) = LicenseState.hs)
        If btnr.Visible AndAlso LicenseState.preatirziu() Then
            ShowLicenseForm()
            Return False
        End If
        Return True
    End Function

    Private Sub ShowLicenseForm()
        Using frmLicense As New LicenseForm
            frmLicense.ShowDialog()
        End Using
    End Sub

    Private Sub btnr_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnr.Click
        ShowLicenseForm()
    End Sub

#End Region

#Region " Lists "

    ''' <summary>
    ''' Plot devices, papers and plot style tables (.ctb and .stb apart) of AutoCAD's active layout.
    ''' </summary>
    Private Sub FillPlotLists()
        Dim cAcad As New clsAcadPlotLateBind(Me)
        Dim oDevices() As Object = cAcad.GetPlotDevices
        If oDevices Is Nothing Then Exit Sub
        cboPlotDevice.Items.AddRange(oDevices)
        cboPaper.Items.AddRange(cAcad.GetMediaSizes)
        For Each sTable As String In cAcad.GetPlotStyleTable
            If sTable.ToLower.EndsWith(".stb") Then lstSTB_PlotStyleTable.Items.Add(sTable) Else lstCTB_PlotStyleTable.Items.Add(sTable)
        Next
    End Sub

    Private Sub cboPlotDevice_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboPlotDevice.SelectionChangeCommitted
        Dim cAcad As New clsAcadPlotLateBind(Me)
        If cAcad.Set_PlotterName(cboPlotDevice.SelectedItem.ToString) = "" Then
            cboPaper.Items.Clear()
            cboPaper.Items.AddRange(cAcad.GetMediaSizes)
        End If
    End Sub

    Private Sub btnAddFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddFiles.Click
        Using dlgOpen As New OpenFileDialog With {.Filter = "Drawings (*.dwg)|*.dwg|All files (*.*)|*.*", .Multiselect = True}
            If dlgOpen.ShowDialog(Me) = DialogResult.OK Then lstFiles.Items.AddRange(dlgOpen.FileNames)
        End Using
    End Sub

    Private Sub btnClearFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearFiles.Click
        lstFiles.Items.Clear()
    End Sub

    ''' <summary>
    ''' The page setups of the active drawing, the source that StartBatch_Import_Page_Setup copies
    ''' the selected rows from.
    ''' </summary>
    Private Sub btnReadPageSetups_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReadPageSetups.Click
        Dim cAcad As New clsAcadPlotLateBind(Me)
        cAcad.SetOrAddActiveDoc()
        dgvPageSetups.DataSource = cAcad.Get_PlotConfigurations
    End Sub

#End Region

#Region " Start "

    ''' <summary>
    ''' The drawings of the chosen tab: the active one, every open one, or the listed files.
    ''' </summary>
    Private Function GetFiles(ByVal cBatch As clsBatch) As DataTable
        Dim dtFiles As New DataTable
        dtFiles.Columns.Add("Path and File Name", GetType(String))
        dtFiles.Columns.Add("Status", GetType(String))
        dtFiles.Columns.Add("Date", GetType(Date))
        If tabFileSelection.SelectedTab Is tabActiveDrawing Then
            dtFiles.Rows.Add(cBatch.Get_ActiveDrawing_FullPath, "Pending.")
        ElseIf tabFileSelection.SelectedTab Is tabAllOpenDrawings Then
            If cBatch.SetOrAddActiveDoc() Then
                For Each oDoc As Object In cBatch.oActiveDoc.Application.Documents
                    dtFiles.Rows.Add(oDoc.FullName, "Pending.")
                Next
            End If
        Else
            For Each sFile As String In lstFiles.Items
                dtFiles.Rows.Add(sFile, "Pending.")
            Next
        End If
        Return dtFiles
    End Function

    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStart.Click

        If btnExit.Text <> "Exit" OrElse Not CheckLicense() Then Exit Sub

        btnExit.Text = "Stop"
        Try
            Dim cBatch As New clsBatch(Me)
            With cBatch
                .dtFiles = GetFiles(cBatch)
                .sPrinterName = cboPlotDevice.Text
                .sPaperName = cboPaper.Text
                .iPlotArea = cboPlotArea.SelectedIndex
                .iNumberCopies = CShort(Math.Max(1, Val(txtNumberCopies.Text)))
                .m_cntrPrintSheetOptions = grpPrintSheetOptions.Controls
                .bUseInitialFileLocationExport = chkUseDrawingFolderExport.Checked
                .sExportedFileLocation = clsUtil.Path_FixTrailingSeparator(txtExportFolder.Text)
                .sZipFileName = txtZipFileName.Text
                .sZipFileLocation = clsUtil.Path_FixTrailingSeparator(txtZipFolder.Text)
                .bZipFilesIndividually = chkZipIndividually.Checked
            End With
            Select Case tabJobs.SelectedTab.Name
                Case "tabPlot" : cBatch.StartBatchPrint()
                Case "tabExport" : cBatch.StartBatchExport()
                Case "tabZip" : cBatch.StartBatchZip()
                Case "tabSystemVariables" : cBatch.StartBatch_System_Variables(clsUtil.GetApplicationDirectoryPath & "System_Variables")
                Case "tabPurgeAndAudit" : cBatch.StartBatch_Purge_And_Audit()
                Case "tabListBlockDefinitions" : cBatch.StartBatch_List_Block_Definitions()
                Case "tabRenameBlockDefinitions" : cBatch.StartBatch_Rename_Block_Definitions()
                Case "tabListBlockReferences" : cBatch.StartBatch_List_Block_References()
                Case "tabReplaceBlocks" : cBatch.StartBatch_Replace_Blocks()
                Case "tabArrangeBlocks" : cBatch.StartBatch_Arrange_Blocks()
                Case "tabInsertAllBlocks" : cBatch.StartBatch_Insert_All_Blocks()
                Case "tabListXData" : cBatch.StartBatch_List_XData()
                Case "tabImportPageSetups" : cBatch.StartBatch_Import_Page_Setup(dgvPageSetups)
            End Select
        Catch ex As Exception
            clsError.FormatErrorText(ex, tabJobs.SelectedTab.Text)
        Finally
            btnExit.Text = "Exit"
        End Try

    End Sub

#End Region

End Class
