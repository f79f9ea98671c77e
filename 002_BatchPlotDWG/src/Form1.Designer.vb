<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabFileSelection = New TabControl
        Me.tabActiveDrawing = New TabPage
        Me.tabAllOpenDrawings = New TabPage
        Me.tabDrawingFiles = New TabPage
        Me.lstFiles = New ListBox
        Me.btnAddFiles = New Button
        Me.btnClearFiles = New Button
        Me.grpPageSettings = New GroupBox
        Me.Label1 = New Label
        Me.cboPlotDevice = New ComboBox
        Me.Label2 = New Label
        Me.cboPaper = New ComboBox
        Me.Label3 = New Label
        Me.cboPlotArea = New ComboBox
        Me.grpOrientation = New GroupBox
        Me.radAutoSelectOrientation = New RadioButton
        Me.rad0Degrees = New RadioButton
        Me.rad90Degrees = New RadioButton
        Me.Label4 = New Label
        Me.txtPlotOffset_X = New TextBox
        Me.txtPlotOffset_Y = New TextBox
        Me.tabJobs = New TabControl
        Me.tabPlot = New TabPage
        Me.tabExport = New TabPage
        Me.tabZip = New TabPage
        Me.tabSystemVariables = New TabPage
        Me.tabPurgeAndAudit = New TabPage
        Me.tabListBlockDefinitions = New TabPage
        Me.tabRenameBlockDefinitions = New TabPage
        Me.tabListBlockReferences = New TabPage
        Me.tabReplaceBlocks = New TabPage
        Me.tabArrangeBlocks = New TabPage
        Me.tabInsertAllBlocks = New TabPage
        Me.tabListXData = New TabPage
        Me.tabImportPageSetups = New TabPage
        Me.Label5 = New Label
        Me.txtNumberCopies = New TextBox
        Me.chkUse_Spooler = New CheckBox
        Me.chkCenterPlot = New CheckBox
        Me.Label6 = New Label
        Me.lstCTB_PlotStyleTable = New ComboBox
        Me.Label7 = New Label
        Me.lstSTB_PlotStyleTable = New ComboBox
        Me.grpPrintSheetOptions = New GroupBox
        Me.Option21 = New RadioButton
        Me.Option22 = New RadioButton
        Me.Option23 = New RadioButton
        Me.Option24 = New RadioButton
        Me.Option25 = New RadioButton
        Me.Label8 = New Label
        Me.txtExportFolder = New TextBox
        Me.chkUseDrawingFolderExport = New CheckBox
        Me.Label9 = New Label
        Me.txtZipFileName = New TextBox
        Me.Label10 = New Label
        Me.txtZipFolder = New TextBox
        Me.chkZipIndividually = New CheckBox
        Me.chkPurgeAll = New CheckBox
        Me.chkAuditAndFixErrors = New CheckBox
        Me.chkPurgeAllAgain = New CheckBox
        Me.chkListBlockDefinitions_IncludeXref = New CheckBox
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks = New CheckBox
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition = New CheckBox
        Me.Label11 = New Label
        Me.txtRenameBlockDefinitions_ExcelFile = New TextBox
        Me.Label12 = New Label
        Me.txtRenameBlockDefinitions_Sheet = New TextBox
        Me.Label13 = New Label
        Me.txtRenameBlockDefinitions_OldNameColumn = New TextBox
        Me.Label14 = New Label
        Me.txtRenameBlockDefinitions_NewNameColumn = New TextBox
        Me.chkListBlockReferences_ListAttributes = New CheckBox
        Me.chkListBlockReferences_DetectEmptyBlockReferences = New CheckBox
        Me.Label15 = New Label
        Me.txtReplaceBlocks_SourceDrawing = New TextBox
        Me.chkReplaceBlocks_ModelSpace = New CheckBox
        Me.chkReplaceBlocks_AllPaperSpaces = New CheckBox
        Me.chkReplaceBlocks_DeleteMatchedReferences = New CheckBox
        Me.chkReplaceBlocks_DeleteMatchedDefinitions = New CheckBox
        Me.chkReplaceBlocks_PreserveDynamicPropValues = New CheckBox
        Me.radReplaceBlocks_PreserveExistingAttValues = New RadioButton
        Me.radReplaceBlocks_UseSourceAttValues = New RadioButton
        Me.Label16 = New Label
        Me.txtReplaceBlocks_Suffix = New TextBox
        Me.Label17 = New Label
        Me.txtInsertAllBlocks_OffsetBetweenBlocks = New TextBox
        Me.Label18 = New Label
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames = New TextBox
        Me.Label19 = New Label
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates = New TextBox
        Me.Label20 = New Label
        Me.txtInsertAllBlocks_Height_BlockName = New TextBox
        Me.Label21 = New Label
        Me.txtInsertAllBlocks_Height_BlockState = New TextBox
        Me.chkInsertAllBlocks_SkipStarBlocks = New CheckBox
        Me.chkInsertAllBlocks_InsertTextWithBlockNames = New CheckBox
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates = New CheckBox
        Me.chkInsertAllBlocks_InsertDynStatesNames = New CheckBox
        Me.Label22 = New Label
        Me.txtListXData_ApplicationName = New TextBox
        Me.dgvPageSetups = New DataGridView
        Me.btnReadPageSetups = New Button
        Me.UserDGV1_BatchResults = New UserDGV
        Me.btnr = New Button
        Me.btnStart = New Button
        Me.btnExit = New Button
        CType(Me.dgvPageSetups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.tabFileSelection.Controls.AddRange(New Control() {Me.tabActiveDrawing, Me.tabAllOpenDrawings, Me.tabDrawingFiles})
        Me.tabFileSelection.Bounds = New Rectangle(12, 12, 430, 190)
        Me.tabFileSelection.Name = "tabFileSelection"
        Me.tabFileSelection.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Me.tabActiveDrawing.Name = "tabActiveDrawing"
        Me.tabActiveDrawing.Text = "Active Drawing"
        Me.tabAllOpenDrawings.Name = "tabAllOpenDrawings"
        Me.tabAllOpenDrawings.Text = "All Open Drawings"
        Me.tabDrawingFiles.Controls.AddRange(New Control() {Me.lstFiles, Me.btnAddFiles, Me.btnClearFiles})
        Me.tabDrawingFiles.Name = "tabDrawingFiles"
        Me.tabDrawingFiles.Text = "Drawing Files"
        Me.lstFiles.Bounds = New Rectangle(6, 6, 410, 121)
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.HorizontalScrollbar = True
        Me.btnAddFiles.Bounds = New Rectangle(6, 133, 90, 23)
        Me.btnAddFiles.Name = "btnAddFiles"
        Me.btnAddFiles.Text = "Add..."
        Me.btnClearFiles.Bounds = New Rectangle(102, 133, 90, 23)
        Me.btnClearFiles.Name = "btnClearFiles"
        Me.btnClearFiles.Text = "Clear"
        Me.grpPageSettings.Controls.AddRange(New Control() {Me.Label1, Me.cboPlotDevice, Me.Label2, Me.cboPaper, Me.Label3, Me.cboPlotArea, Me.grpOrientation, Me.Label4, Me.txtPlotOffset_X, Me.txtPlotOffset_Y})
        Me.grpPageSettings.Bounds = New Rectangle(450, 12, 438, 190)
        Me.grpPageSettings.Name = "grpPageSettings"
        Me.grpPageSettings.Text = "Page settings"
        Me.Label1.Bounds = New Rectangle(6, 23, 80, 17)
        Me.Label1.Text = "Plot device"
        Me.cboPlotDevice.Bounds = New Rectangle(90, 20, 340, 21)
        Me.cboPlotDevice.Name = "cboPlotDevice"
        Me.Label2.Bounds = New Rectangle(6, 50, 80, 17)
        Me.Label2.Text = "Paper"
        Me.cboPaper.Bounds = New Rectangle(90, 47, 340, 21)
        Me.cboPaper.Name = "cboPaper"
        Me.Label3.Bounds = New Rectangle(6, 77, 80, 17)
        Me.Label3.Text = "Plot area"
        Me.cboPlotArea.Bounds = New Rectangle(90, 74, 150, 21)
        Me.cboPlotArea.Name = "cboPlotArea"
        Me.cboPlotArea.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboPlotArea.Items.AddRange(New Object() {"Display", "Extents", "Limits", "View", "Window", "Layout"})
        Me.grpOrientation.Controls.AddRange(New Control() {Me.radAutoSelectOrientation, Me.rad0Degrees, Me.rad90Degrees})
        Me.grpOrientation.Bounds = New Rectangle(6, 101, 200, 82)
        Me.grpOrientation.Name = "grpOrientation"
        Me.grpOrientation.Text = "Orientation"
        Me.radAutoSelectOrientation.Bounds = New Rectangle(6, 17, 220, 17)
        Me.radAutoSelectOrientation.Name = "radAutoSelectOrientation"
        Me.radAutoSelectOrientation.Text = "Auto (portrait 0°, else 90°)"
        Me.rad0Degrees.Bounds = New Rectangle(6, 38, 220, 17)
        Me.rad0Degrees.Name = "rad0Degrees"
        Me.rad0Degrees.Text = "0°"
        Me.rad90Degrees.Bounds = New Rectangle(6, 59, 220, 17)
        Me.rad90Degrees.Name = "rad90Degrees"
        Me.rad90Degrees.Text = "90°"
        Me.Label4.Bounds = New Rectangle(215, 110, 90, 17)
        Me.Label4.Text = "Plot offset X, Y"
        Me.txtPlotOffset_X.Bounds = New Rectangle(310, 107, 55, 20)
        Me.txtPlotOffset_X.Name = "txtPlotOffset_X"
        Me.txtPlotOffset_X.Text = "0"
        Me.txtPlotOffset_Y.Bounds = New Rectangle(372, 107, 55, 20)
        Me.txtPlotOffset_Y.Name = "txtPlotOffset_Y"
        Me.txtPlotOffset_Y.Text = "0"
        Me.tabJobs.Controls.AddRange(New Control() {Me.tabPlot, Me.tabExport, Me.tabZip, Me.tabSystemVariables, Me.tabPurgeAndAudit, Me.tabListBlockDefinitions, Me.tabRenameBlockDefinitions, Me.tabListBlockReferences, Me.tabReplaceBlocks, Me.tabArrangeBlocks, Me.tabInsertAllBlocks, Me.tabListXData, Me.tabImportPageSetups})
        Me.tabJobs.Bounds = New Rectangle(12, 210, 876, 200)
        Me.tabJobs.Name = "tabJobs"
        Me.tabJobs.Multiline = True
        Me.tabPlot.Controls.AddRange(New Control() {Me.Label5, Me.txtNumberCopies, Me.chkUse_Spooler, Me.chkCenterPlot, Me.Label6, Me.lstCTB_PlotStyleTable, Me.Label7, Me.lstSTB_PlotStyleTable, Me.grpPrintSheetOptions})
        Me.tabPlot.Name = "tabPlot"
        Me.tabPlot.Text = "Plot"
        Me.tabExport.Controls.AddRange(New Control() {Me.Label8, Me.txtExportFolder, Me.chkUseDrawingFolderExport})
        Me.tabExport.Name = "tabExport"
        Me.tabExport.Text = "Export"
        Me.tabZip.Controls.AddRange(New Control() {Me.Label9, Me.txtZipFileName, Me.Label10, Me.txtZipFolder, Me.chkZipIndividually})
        Me.tabZip.Name = "tabZip"
        Me.tabZip.Text = "Zip"
        Me.tabSystemVariables.Name = "tabSystemVariables"
        Me.tabSystemVariables.Text = "System Variables"
        Me.tabPurgeAndAudit.Controls.AddRange(New Control() {Me.chkPurgeAll, Me.chkAuditAndFixErrors, Me.chkPurgeAllAgain})
        Me.tabPurgeAndAudit.Name = "tabPurgeAndAudit"
        Me.tabPurgeAndAudit.Text = "Purge and Audit"
        Me.tabListBlockDefinitions.Controls.AddRange(New Control() {Me.chkListBlockDefinitions_IncludeXref, Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks, Me.chkListBlockDefinitions_DetectEmptyBlockDefinition})
        Me.tabListBlockDefinitions.Name = "tabListBlockDefinitions"
        Me.tabListBlockDefinitions.Text = "List Block Definitions"
        Me.tabRenameBlockDefinitions.Controls.AddRange(New Control() {Me.Label11, Me.txtRenameBlockDefinitions_ExcelFile, Me.Label12, Me.txtRenameBlockDefinitions_Sheet, Me.Label13, Me.txtRenameBlockDefinitions_OldNameColumn, Me.Label14, Me.txtRenameBlockDefinitions_NewNameColumn})
        Me.tabRenameBlockDefinitions.Name = "tabRenameBlockDefinitions"
        Me.tabRenameBlockDefinitions.Text = "Rename Block Definitions"
        Me.tabListBlockReferences.Controls.AddRange(New Control() {Me.chkListBlockReferences_ListAttributes, Me.chkListBlockReferences_DetectEmptyBlockReferences})
        Me.tabListBlockReferences.Name = "tabListBlockReferences"
        Me.tabListBlockReferences.Text = "List Block References"
        Me.tabReplaceBlocks.Controls.AddRange(New Control() {Me.Label15, Me.txtReplaceBlocks_SourceDrawing, Me.chkReplaceBlocks_ModelSpace, Me.chkReplaceBlocks_AllPaperSpaces, Me.chkReplaceBlocks_DeleteMatchedReferences, Me.chkReplaceBlocks_DeleteMatchedDefinitions, Me.chkReplaceBlocks_PreserveDynamicPropValues, Me.radReplaceBlocks_PreserveExistingAttValues, Me.radReplaceBlocks_UseSourceAttValues, Me.Label16, Me.txtReplaceBlocks_Suffix})
        Me.tabReplaceBlocks.Name = "tabReplaceBlocks"
        Me.tabReplaceBlocks.Text = "Replace Blocks"
        Me.tabArrangeBlocks.Name = "tabArrangeBlocks"
        Me.tabArrangeBlocks.Text = "Arrange Blocks"
        Me.tabInsertAllBlocks.Controls.AddRange(New Control() {Me.Label17, Me.txtInsertAllBlocks_OffsetBetweenBlocks, Me.Label18, Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames, Me.Label19, Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates, Me.Label20, Me.txtInsertAllBlocks_Height_BlockName, Me.Label21, Me.txtInsertAllBlocks_Height_BlockState, Me.chkInsertAllBlocks_SkipStarBlocks, Me.chkInsertAllBlocks_InsertTextWithBlockNames, Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates, Me.chkInsertAllBlocks_InsertDynStatesNames})
        Me.tabInsertAllBlocks.Name = "tabInsertAllBlocks"
        Me.tabInsertAllBlocks.Text = "Insert All Blocks"
        Me.tabListXData.Controls.AddRange(New Control() {Me.Label22, Me.txtListXData_ApplicationName})
        Me.tabListXData.Name = "tabListXData"
        Me.tabListXData.Text = "List XData"
        Me.tabImportPageSetups.Controls.AddRange(New Control() {Me.dgvPageSetups, Me.btnReadPageSetups})
        Me.tabImportPageSetups.Name = "tabImportPageSetups"
        Me.tabImportPageSetups.Text = "Import Page Setups"
        Me.Label5.Bounds = New Rectangle(6, 9, 80, 17)
        Me.Label5.Text = "Copies"
        Me.txtNumberCopies.Bounds = New Rectangle(90, 6, 40, 20)
        Me.txtNumberCopies.Name = "txtNumberCopies"
        Me.txtNumberCopies.Text = "1"
        Me.chkUse_Spooler.Bounds = New Rectangle(6, 32, 220, 17)
        Me.chkUse_Spooler.Name = "chkUse_Spooler"
        Me.chkUse_Spooler.Text = "Use the spooler"
        Me.chkCenterPlot.Bounds = New Rectangle(6, 55, 220, 17)
        Me.chkCenterPlot.Name = "chkCenterPlot"
        Me.chkCenterPlot.Text = "Center the plot"
        Me.Label6.Bounds = New Rectangle(6, 84, 80, 17)
        Me.Label6.Text = "CTB table"
        Me.lstCTB_PlotStyleTable.Bounds = New Rectangle(90, 81, 200, 21)
        Me.lstCTB_PlotStyleTable.Name = "lstCTB_PlotStyleTable"
        Me.Label7.Bounds = New Rectangle(6, 111, 80, 17)
        Me.Label7.Text = "STB table"
        Me.lstSTB_PlotStyleTable.Bounds = New Rectangle(90, 108, 200, 21)
        Me.lstSTB_PlotStyleTable.Name = "lstSTB_PlotStyleTable"
        Me.grpPrintSheetOptions.Controls.AddRange(New Control() {Me.Option21, Me.Option22, Me.Option23, Me.Option24, Me.Option25})
        Me.grpPrintSheetOptions.Bounds = New Rectangle(310, 6, 300, 140)
        Me.grpPrintSheetOptions.Name = "grpPrintSheetOptions"
        Me.grpPrintSheetOptions.Text = "Plot"
        Me.Option21.Bounds = New Rectangle(6, 17, 220, 17)
        Me.Option21.Name = "Option21"
        Me.Option21.Text = "Active layout or model tab"
        Me.Option22.Bounds = New Rectangle(6, 40, 220, 17)
        Me.Option22.Name = "Option22"
        Me.Option22.Text = "Model space only"
        Me.Option23.Bounds = New Rectangle(6, 63, 220, 17)
        Me.Option23.Name = "Option23"
        Me.Option23.Text = "Active layout only"
        Me.Option24.Bounds = New Rectangle(6, 86, 220, 17)
        Me.Option24.Name = "Option24"
        Me.Option24.Text = "All layouts"
        Me.Option25.Bounds = New Rectangle(6, 109, 220, 17)
        Me.Option25.Name = "Option25"
        Me.Option25.Text = "All layouts and the model tab"
        Me.Label8.Bounds = New Rectangle(6, 9, 80, 17)
        Me.Label8.Text = "Folder"
        Me.txtExportFolder.Bounds = New Rectangle(90, 6, 400, 20)
        Me.txtExportFolder.Name = "txtExportFolder"
        Me.chkUseDrawingFolderExport.Bounds = New Rectangle(90, 32, 220, 17)
        Me.chkUseDrawingFolderExport.Name = "chkUseDrawingFolderExport"
        Me.chkUseDrawingFolderExport.Text = "Use each drawing's folder"
        Me.Label9.Bounds = New Rectangle(6, 9, 80, 17)
        Me.Label9.Text = "Zip file name"
        Me.txtZipFileName.Bounds = New Rectangle(90, 6, 200, 20)
        Me.txtZipFileName.Name = "txtZipFileName"
        Me.Label10.Bounds = New Rectangle(6, 36, 80, 17)
        Me.Label10.Text = "Folder"
        Me.txtZipFolder.Bounds = New Rectangle(90, 33, 400, 20)
        Me.txtZipFolder.Name = "txtZipFolder"
        Me.chkZipIndividually.Bounds = New Rectangle(90, 59, 220, 17)
        Me.chkZipIndividually.Name = "chkZipIndividually"
        Me.chkZipIndividually.Text = "Zip each file individually"
        Me.chkPurgeAll.Bounds = New Rectangle(6, 6, 220, 17)
        Me.chkPurgeAll.Name = "chkPurgeAll"
        Me.chkPurgeAll.Text = "Purge all"
        Me.chkAuditAndFixErrors.Bounds = New Rectangle(6, 29, 220, 17)
        Me.chkAuditAndFixErrors.Name = "chkAuditAndFixErrors"
        Me.chkAuditAndFixErrors.Text = "Audit and fix errors"
        Me.chkPurgeAllAgain.Bounds = New Rectangle(6, 52, 220, 17)
        Me.chkPurgeAllAgain.Name = "chkPurgeAllAgain"
        Me.chkPurgeAllAgain.Text = "Purge all again"
        Me.chkListBlockDefinitions_IncludeXref.Bounds = New Rectangle(6, 6, 220, 17)
        Me.chkListBlockDefinitions_IncludeXref.Name = "chkListBlockDefinitions_IncludeXref"
        Me.chkListBlockDefinitions_IncludeXref.Text = "Include Xrefs"
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Bounds = New Rectangle(6, 29, 220, 17)
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Name = "chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks"
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Text = "List the entities inside the blocks"
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.Bounds = New Rectangle(6, 52, 220, 17)
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.Name = "chkListBlockDefinitions_DetectEmptyBlockDefinition"
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.Text = "Detect empty definitions"
        Me.Label11.Bounds = New Rectangle(6, 9, 130, 17)
        Me.Label11.Text = "Excel file"
        Me.txtRenameBlockDefinitions_ExcelFile.Bounds = New Rectangle(140, 6, 400, 20)
        Me.txtRenameBlockDefinitions_ExcelFile.Name = "txtRenameBlockDefinitions_ExcelFile"
        Me.Label12.Bounds = New Rectangle(6, 36, 130, 17)
        Me.Label12.Text = "Sheet"
        Me.txtRenameBlockDefinitions_Sheet.Bounds = New Rectangle(140, 33, 150, 20)
        Me.txtRenameBlockDefinitions_Sheet.Name = "txtRenameBlockDefinitions_Sheet"
        Me.Label13.Bounds = New Rectangle(6, 63, 130, 17)
        Me.Label13.Text = "Old names column"
        Me.txtRenameBlockDefinitions_OldNameColumn.Bounds = New Rectangle(140, 60, 50, 20)
        Me.txtRenameBlockDefinitions_OldNameColumn.Name = "txtRenameBlockDefinitions_OldNameColumn"
        Me.Label14.Bounds = New Rectangle(6, 90, 130, 17)
        Me.Label14.Text = "New names column"
        Me.txtRenameBlockDefinitions_NewNameColumn.Bounds = New Rectangle(140, 87, 50, 20)
        Me.txtRenameBlockDefinitions_NewNameColumn.Name = "txtRenameBlockDefinitions_NewNameColumn"
        Me.chkListBlockReferences_ListAttributes.Bounds = New Rectangle(6, 6, 220, 17)
        Me.chkListBlockReferences_ListAttributes.Name = "chkListBlockReferences_ListAttributes"
        Me.chkListBlockReferences_ListAttributes.Text = "List the attributes"
        Me.chkListBlockReferences_DetectEmptyBlockReferences.Bounds = New Rectangle(6, 29, 220, 17)
        Me.chkListBlockReferences_DetectEmptyBlockReferences.Name = "chkListBlockReferences_DetectEmptyBlockReferences"
        Me.chkListBlockReferences_DetectEmptyBlockReferences.Text = "Detect empty references"
        Me.Label15.Bounds = New Rectangle(6, 9, 130, 17)
        Me.Label15.Text = "Source drawing"
        Me.txtReplaceBlocks_SourceDrawing.Bounds = New Rectangle(140, 6, 400, 20)
        Me.txtReplaceBlocks_SourceDrawing.Name = "txtReplaceBlocks_SourceDrawing"
        Me.chkReplaceBlocks_ModelSpace.Bounds = New Rectangle(6, 32, 220, 17)
        Me.chkReplaceBlocks_ModelSpace.Name = "chkReplaceBlocks_ModelSpace"
        Me.chkReplaceBlocks_ModelSpace.Text = "Model space"
        Me.chkReplaceBlocks_AllPaperSpaces.Bounds = New Rectangle(6, 55, 220, 17)
        Me.chkReplaceBlocks_AllPaperSpaces.Name = "chkReplaceBlocks_AllPaperSpaces"
        Me.chkReplaceBlocks_AllPaperSpaces.Text = "All paper spaces"
        Me.chkReplaceBlocks_DeleteMatchedReferences.Bounds = New Rectangle(6, 78, 220, 17)
        Me.chkReplaceBlocks_DeleteMatchedReferences.Name = "chkReplaceBlocks_DeleteMatchedReferences"
        Me.chkReplaceBlocks_DeleteMatchedReferences.Text = "Delete the matched references"
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.Bounds = New Rectangle(6, 101, 220, 17)
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.Name = "chkReplaceBlocks_DeleteMatchedDefinitions"
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.Text = "Delete the matched definitions"
        Me.chkReplaceBlocks_PreserveDynamicPropValues.Bounds = New Rectangle(6, 124, 220, 17)
        Me.chkReplaceBlocks_PreserveDynamicPropValues.Name = "chkReplaceBlocks_PreserveDynamicPropValues"
        Me.chkReplaceBlocks_PreserveDynamicPropValues.Text = "Keep the dynamic property values"
        Me.radReplaceBlocks_PreserveExistingAttValues.Bounds = New Rectangle(300, 32, 220, 17)
        Me.radReplaceBlocks_PreserveExistingAttValues.Name = "radReplaceBlocks_PreserveExistingAttValues"
        Me.radReplaceBlocks_PreserveExistingAttValues.Text = "Keep the existing attribute values"
        Me.radReplaceBlocks_UseSourceAttValues.Bounds = New Rectangle(300, 55, 220, 17)
        Me.radReplaceBlocks_UseSourceAttValues.Name = "radReplaceBlocks_UseSourceAttValues"
        Me.radReplaceBlocks_UseSourceAttValues.Text = "Take the source's attribute values"
        Me.Label16.Bounds = New Rectangle(300, 84, 50, 17)
        Me.Label16.Text = "Suffix"
        Me.txtReplaceBlocks_Suffix.Bounds = New Rectangle(360, 81, 100, 20)
        Me.txtReplaceBlocks_Suffix.Name = "txtReplaceBlocks_Suffix"
        Me.Label17.Bounds = New Rectangle(6, 9, 130, 17)
        Me.Label17.Text = "Offset between blocks"
        Me.txtInsertAllBlocks_OffsetBetweenBlocks.Bounds = New Rectangle(140, 6, 60, 20)
        Me.txtInsertAllBlocks_OffsetBetweenBlocks.Name = "txtInsertAllBlocks_OffsetBetweenBlocks"
        Me.Label18.Bounds = New Rectangle(6, 36, 130, 17)
        Me.Label18.Text = "Offset to the names"
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Bounds = New Rectangle(140, 33, 60, 20)
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Name = "txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames"
        Me.Label19.Bounds = New Rectangle(6, 63, 130, 17)
        Me.Label19.Text = "Offset between states"
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Bounds = New Rectangle(140, 60, 60, 20)
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Name = "txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates"
        Me.Label20.Bounds = New Rectangle(6, 90, 130, 17)
        Me.Label20.Text = "Name text height"
        Me.txtInsertAllBlocks_Height_BlockName.Bounds = New Rectangle(140, 87, 60, 20)
        Me.txtInsertAllBlocks_Height_BlockName.Name = "txtInsertAllBlocks_Height_BlockName"
        Me.Label21.Bounds = New Rectangle(6, 117, 130, 17)
        Me.Label21.Text = "State text height"
        Me.txtInsertAllBlocks_Height_BlockState.Bounds = New Rectangle(140, 114, 60, 20)
        Me.txtInsertAllBlocks_Height_BlockState.Name = "txtInsertAllBlocks_Height_BlockState"
        Me.chkInsertAllBlocks_SkipStarBlocks.Bounds = New Rectangle(230, 6, 220, 17)
        Me.chkInsertAllBlocks_SkipStarBlocks.Name = "chkInsertAllBlocks_SkipStarBlocks"
        Me.chkInsertAllBlocks_SkipStarBlocks.Text = "Skip the * blocks"
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.Bounds = New Rectangle(230, 29, 220, 17)
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.Name = "chkInsertAllBlocks_InsertTextWithBlockNames"
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.Text = "Insert the block names"
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Bounds = New Rectangle(230, 52, 220, 17)
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Name = "chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates"
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Text = "Dynamic blocks in all their states"
        Me.chkInsertAllBlocks_InsertDynStatesNames.Bounds = New Rectangle(230, 75, 220, 17)
        Me.chkInsertAllBlocks_InsertDynStatesNames.Name = "chkInsertAllBlocks_InsertDynStatesNames"
        Me.chkInsertAllBlocks_InsertDynStatesNames.Text = "Insert the states' names"
        Me.Label22.Bounds = New Rectangle(6, 9, 130, 17)
        Me.Label22.Text = "Application name"
        Me.txtListXData_ApplicationName.Bounds = New Rectangle(140, 6, 200, 20)
        Me.txtListXData_ApplicationName.Name = "txtListXData_ApplicationName"
        Me.dgvPageSetups.Bounds = New Rectangle(6, 6, 400, 120)
        Me.dgvPageSetups.Name = "dgvPageSetups"
        Me.dgvPageSetups.AllowUserToAddRows = False
        Me.dgvPageSetups.ReadOnly = True
        Me.dgvPageSetups.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.btnReadPageSetups.Bounds = New Rectangle(415, 6, 200, 23)
        Me.btnReadPageSetups.Name = "btnReadPageSetups"
        Me.btnReadPageSetups.Text = "Read from the active drawing"
        Me.UserDGV1_BatchResults.Bounds = New Rectangle(12, 418, 876, 180)
        Me.UserDGV1_BatchResults.Name = "UserDGV1_BatchResults"
        Me.UserDGV1_BatchResults.Anchor = CType(15, AnchorStyles)
        Me.btnr.Bounds = New Rectangle(12, 606, 120, 23)
        Me.btnr.Name = "btnr"
        Me.btnr.Text = "Register..."
        Me.btnr.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Me.btnStart.Bounds = New Rectangle(688, 606, 95, 23)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Text = "Start"
        Me.btnStart.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.btnExit.Bounds = New Rectangle(793, 606, 95, 23)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Text = "Exit"
        Me.btnExit.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        '
        'Form1
        '
        Me.ClientSize = New Drawing.Size(900, 640)
        Me.Controls.AddRange(New Control() {Me.tabFileSelection, Me.grpPageSettings, Me.tabJobs, Me.UserDGV1_BatchResults, Me.btnr, Me.btnStart, Me.btnExit})
        Me.MinimumSize = New Drawing.Size(916, 678)
        Me.Name = "Form1"
        Me.Text = "Batch Plot DWG"
        CType(Me.dgvPageSetups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabFileSelection As TabControl
    Friend WithEvents tabActiveDrawing As TabPage
    Friend WithEvents tabAllOpenDrawings As TabPage
    Friend WithEvents tabDrawingFiles As TabPage
    Friend WithEvents lstFiles As ListBox
    Friend WithEvents btnAddFiles As Button
    Friend WithEvents btnClearFiles As Button
    Friend WithEvents grpPageSettings As GroupBox
    Friend WithEvents cboPlotDevice As ComboBox
    Friend WithEvents cboPaper As ComboBox
    Friend WithEvents cboPlotArea As ComboBox
    Friend WithEvents grpOrientation As GroupBox
    Friend WithEvents radAutoSelectOrientation As RadioButton
    Friend WithEvents rad0Degrees As RadioButton
    Friend WithEvents rad90Degrees As RadioButton
    Friend WithEvents txtPlotOffset_X As TextBox
    Friend WithEvents txtPlotOffset_Y As TextBox
    Friend WithEvents tabJobs As TabControl
    Friend WithEvents tabPlot As TabPage
    Friend WithEvents tabExport As TabPage
    Friend WithEvents tabZip As TabPage
    Friend WithEvents tabSystemVariables As TabPage
    Friend WithEvents tabPurgeAndAudit As TabPage
    Friend WithEvents tabListBlockDefinitions As TabPage
    Friend WithEvents tabRenameBlockDefinitions As TabPage
    Friend WithEvents tabListBlockReferences As TabPage
    Friend WithEvents tabReplaceBlocks As TabPage
    Friend WithEvents tabArrangeBlocks As TabPage
    Friend WithEvents tabInsertAllBlocks As TabPage
    Friend WithEvents tabListXData As TabPage
    Friend WithEvents tabImportPageSetups As TabPage
    Friend WithEvents txtNumberCopies As TextBox
    Friend WithEvents chkUse_Spooler As CheckBox
    Friend WithEvents chkCenterPlot As CheckBox
    Friend WithEvents lstCTB_PlotStyleTable As ComboBox
    Friend WithEvents lstSTB_PlotStyleTable As ComboBox
    Friend WithEvents grpPrintSheetOptions As GroupBox
    Friend WithEvents Option21 As RadioButton
    Friend WithEvents Option22 As RadioButton
    Friend WithEvents Option23 As RadioButton
    Friend WithEvents Option24 As RadioButton
    Friend WithEvents Option25 As RadioButton
    Friend WithEvents txtExportFolder As TextBox
    Friend WithEvents chkUseDrawingFolderExport As CheckBox
    Friend WithEvents txtZipFileName As TextBox
    Friend WithEvents txtZipFolder As TextBox
    Friend WithEvents chkZipIndividually As CheckBox
    Friend WithEvents chkPurgeAll As CheckBox
    Friend WithEvents chkAuditAndFixErrors As CheckBox
    Friend WithEvents chkPurgeAllAgain As CheckBox
    Friend WithEvents chkListBlockDefinitions_IncludeXref As CheckBox
    Friend WithEvents chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks As CheckBox
    Friend WithEvents chkListBlockDefinitions_DetectEmptyBlockDefinition As CheckBox
    Friend WithEvents txtRenameBlockDefinitions_ExcelFile As TextBox
    Friend WithEvents txtRenameBlockDefinitions_Sheet As TextBox
    Friend WithEvents txtRenameBlockDefinitions_OldNameColumn As TextBox
    Friend WithEvents txtRenameBlockDefinitions_NewNameColumn As TextBox
    Friend WithEvents chkListBlockReferences_ListAttributes As CheckBox
    Friend WithEvents chkListBlockReferences_DetectEmptyBlockReferences As CheckBox
    Friend WithEvents txtReplaceBlocks_SourceDrawing As TextBox
    Friend WithEvents chkReplaceBlocks_ModelSpace As CheckBox
    Friend WithEvents chkReplaceBlocks_AllPaperSpaces As CheckBox
    Friend WithEvents chkReplaceBlocks_DeleteMatchedReferences As CheckBox
    Friend WithEvents chkReplaceBlocks_DeleteMatchedDefinitions As CheckBox
    Friend WithEvents chkReplaceBlocks_PreserveDynamicPropValues As CheckBox
    Friend WithEvents radReplaceBlocks_PreserveExistingAttValues As RadioButton
    Friend WithEvents radReplaceBlocks_UseSourceAttValues As RadioButton
    Friend WithEvents txtReplaceBlocks_Suffix As TextBox
    Friend WithEvents txtInsertAllBlocks_OffsetBetweenBlocks As TextBox
    Friend WithEvents txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames As TextBox
    Friend WithEvents txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates As TextBox
    Friend WithEvents txtInsertAllBlocks_Height_BlockName As TextBox
    Friend WithEvents txtInsertAllBlocks_Height_BlockState As TextBox
    Friend WithEvents chkInsertAllBlocks_SkipStarBlocks As CheckBox
    Friend WithEvents chkInsertAllBlocks_InsertTextWithBlockNames As CheckBox
    Friend WithEvents chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates As CheckBox
    Friend WithEvents chkInsertAllBlocks_InsertDynStatesNames As CheckBox
    Friend WithEvents txtListXData_ApplicationName As TextBox
    Friend WithEvents dgvPageSetups As DataGridView
    Friend WithEvents btnReadPageSetups As Button
    Friend WithEvents UserDGV1_BatchResults As UserDGV
    Friend WithEvents btnr As Button
    Friend WithEvents btnStart As Button
    Friend WithEvents btnExit As Button
    Friend Label1, Label2, Label3, Label4, Label5, Label6, Label7, Label8, Label9, Label10, Label11, Label12, Label13, Label14, Label15, Label16, Label17, Label18, Label19, Label20, Label21, Label22 As Label

End Class
