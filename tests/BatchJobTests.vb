Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Batch_Plot_DWG

''' <summary>
''' The batch jobs as a user runs them: the two drawings A and B in the Drawing Files list, the job's
''' tab and its fields filled, then Start. Each drawing has BLK_A (a line and the attribute TAG)
''' referenced in model space (TAG holds the drawing's name) and in Layout1, BLK_EMPTY referenced in
''' model space, BLK_UNUSED referenced nowhere, a line with XData of MYAPP and the page setup
''' "&lt;name&gt; Setup" on A3.
''' </summary>
<Collection("AutoCAD")>
Public Class BatchJobTests
    Implements IDisposable

    ''' <summary>
    ''' Canonical media name given both to the plot form's paper combo and to every drawing's page
    ''' setup, so the plot log and the imported page setup can be checked against it; the saved-size
    ''' plot expects it to be absent.
    ''' </summary>
    Private Const A3 As String = "ISO_full_bleed_A3_(297.00_x_420.00_MM)"
    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so each test makes this object
    ''' afresh and uses it, apart from the form, to build, open, inspect and close drawings.
    ''' </summary>
    Private ReadOnly m_oAcad As Object = CreateObject("AutoCAD.Application")
    ''' <summary>
    ''' A GUID names the folder, so the drawings, plot log, exports, archives and workbook of one
    ''' test never meet those of another.
    ''' </summary>
    Private ReadOnly m_sFolder As String = Path.Combine(Path.GetTempPath(), "BatchJobTests", Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' A new Form1 rather than the program's default instance; the tests drive it only by setting
    ''' its controls and clicking its buttons.
    ''' </summary>
    Private ReadOnly m_oForm As New Form1
    ''' <summary>
    ''' Full paths returned by MakeDrawing; the list holds A before B, so every job reports A's row
    ''' first and the "|"-joined status strings depend on that order.
    ''' </summary>
    Private ReadOnly m_sA As String
    Private ReadOnly m_sB As String

    ''' <summary>
    ''' The folder must exist before MakeDrawing saves into it, and CloseAll runs first so AutoCAD
    ''' holds no earlier documents when the drawings are made; each MakeDrawing closes its own
    ''' document again.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(m_sFolder)
        CloseAll()
        m_sA = MakeDrawing("A")
        m_sB = MakeDrawing("B")
        m_oForm.Show()
        m_oForm.tabFileSelection.SelectedTab = m_oForm.tabDrawingFiles
        m_oForm.lstFiles.Items.Clear()
        m_oForm.lstFiles.Items.AddRange({m_sA, m_sB})
    End Sub

    ''' <summary>
    ''' Documents are closed without saving, which discards whatever a test left open, writable or
    ''' read-only.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
        m_oForm.Dispose()
    End Sub

#Region " Jobs "

    <Fact>
    Public Sub Plot_PlotsEachDrawingOnTheDevice()
        ' The plot log AcadPlot.log is written to the folder this variable names, one line per
        ' plot, so it must be set before Start.
        Environment.SetEnvironmentVariable("ACAD_STANDIN_PLOTLOG_DIR", m_sFolder)
        m_oForm.cboPlotDevice.Text = "DWG To PDF.pc3"
        m_oForm.cboPaper.Text = A3
        ' The combo's index is set from the enum value, so its items must follow the AcPlotType
        ' order; the extents area then appears as PlotType=1 in the log.
        m_oForm.cboPlotArea.SelectedIndex = AcPlotType.acExtents
        m_oForm.Option21.Checked = True
        m_oForm.radAutoSelectOrientation.Checked = True
        m_oForm.chkUse_Spooler.Checked = False

        ' One status per drawing, A then B, taken from the table the results grid shows after the
        ' job.
        Assert.Equal("Printed OK.|Printed OK.", Statuses(Start(m_oForm.tabPlot)))
        Dim sLog() As String = File.ReadAllLines(Path.Combine(m_sFolder, "AcadPlot.log"))
        Assert.Equal(2, sLog.Length)
        ' A's line begins with its path, the Model layout, one copy, the device and the A3 paper,
        ' in exactly this key order.
        Assert.StartsWith("Drawing=" & m_sA & ";Layout=Model;Copies=1;ConfigName=DWG To PDF.pc3;CanonicalMediaName=" & A3, sLog(0))
        ' With automatic orientation B is plotted unrotated, and the extents area is logged as
        ' plot type 1.
        Assert.Contains("PlotRotation=0;PlotType=1", sLog(1))
        Assert.Contains("Drawing=" & m_sB, sLog(1))

        ' With the paper size saved in the drawing, the layout keeps its own paper and is plotted.
        Dim oBatch As clsBatch = NewBatch(m_sA)
        ' The batch is driven directly here, so the fields the form would set for a plot are
        ' filled by hand.
        oBatch.sPrinterName = "DWG To PDF.pc3"
        oBatch.sPaperName = A3
        oBatch.iNumberCopies = 1
        oBatch.m_cntrPrintSheetOptions = m_oForm.grpPrintSheetOptions.Controls
        oBatch.bUseSizeSavedInDoc = True
        ' A job's loop only runs while the caption reads "Stop"; it is put back to "Exit"
        ' afterwards because Start asserts that caption before each click.
        m_oForm.btnExit.Text = "Stop"
        oBatch.StartBatchPrint()
        m_oForm.btnExit.Text = "Exit"
        ' The batch's own table holds only A, so there is a single status.
        Assert.Equal("Printed OK.", Statuses(oBatch.dtFiles))
        sLog = File.ReadAllLines(Path.Combine(m_sFolder, "AcadPlot.log"))
        ' The third line is appended to the two from the form's run; the log is not cleared
        ' between runs.
        Assert.Equal(3, sLog.Length)
        Assert.StartsWith("Drawing=" & m_sA & ";Layout=Model;Copies=1;ConfigName=DWG To PDF.pc3;", sLog(2))
        ' With bUseSizeSavedInDoc the layout's own paper wins, so the A3 name given to the batch
        ' does not reach the log.
        Assert.DoesNotContain(A3, sLog(2))
    End Sub

    <Fact>
    Public Sub Export_WritesAFileForEachDrawing()
        ' An explicit export folder is given, so each output is named after its drawing with a
        ' .dxf extension and lands in the test folder.
        m_oForm.cboPlotDevice.Text = "DWG To DXF"
        m_oForm.cboPaper.Text = "A4"
        m_oForm.chkUseDrawingFolderExport.Checked = False
        m_oForm.txtExportFolder.Text = m_sFolder

        Assert.Equal("Exported OK.|Exported OK.", Statuses(Start(m_oForm.tabExport)))
        ' A's output holds the block reference's entity type as text, which shows the drawing's
        ' content was written and not just an empty file.
        Assert.Contains("AcDbBlockReference", File.ReadAllText(Path.Combine(m_sFolder, "A.dxf")))
        Assert.True(File.Exists(Path.Combine(m_sFolder, "B.dxf")))

        ' A plot to file that fails (the folder named is a file) is reported in the row.
        m_oForm.cboPlotDevice.Text = "DWG To PDF.pc3"
        ' A.dxf exists as a file since the export above, so the folder named here cannot be
        ' written to and both rows report the error; this step depends on running after that
        ' export.
        m_oForm.txtExportFolder.Text = Path.Combine(m_sFolder, "A.dxf")
        Assert.Equal("Error Exporting.|Error Exporting.", Statuses(Start(m_oForm.tabExport)))
    End Sub

    <Fact>
    Public Sub Zip_PutsEachDrawingInItsOwnArchiveOrAllInOne()
        ' With Zip Individually each drawing gets an archive named after it that holds only its
        ' own .dwg.
        m_oForm.txtZipFolder.Text = m_sFolder
        m_oForm.chkZipIndividually.Checked = True

        Assert.Equal("Zipped OK.|Zipped OK.", Statuses(Start(m_oForm.tabZip)))
        Assert.Equal({"A.dwg"}, ZipEntries("A.zip"))
        Assert.Equal({"B.dwg"}, ZipEntries("B.zip"))

        ' Without it, both drawings go into one archive named by txtZipFileName, yet each row
        ' still gets its own status.
        m_oForm.chkZipIndividually.Checked = False
        m_oForm.txtZipFileName.Text = "Drawings"
        Assert.Equal("Zipped OK.|Zipped OK.", Statuses(Start(m_oForm.tabZip)))
        Assert.Equal({"A.dwg", "B.dwg"}, ZipEntries("Drawings.zip"))
    End Sub

    <Fact>
    Public Sub SystemVariables_ListsEachVariableOfTheShippedList()
        ' One result row per variable per drawing, so two drawings give twice the rows of the
        ' shipped list.
        Dim dtResults As DataTable = Start(m_oForm.tabSystemVariables)

        Dim dsList As New DataSet
        dsList.ReadXml(Base.clsUtil.GetApplicationDirectoryPath & "System_Variables.xml")
        Assert.Equal(2 * dsList.Tables("Data").Rows.Count, dtResults.Rows.Count)
        ' Select returns rows in table order, A then B, so index 1 is B's INSUNITS row.
        Assert.Equal("1", dtResults.Select("[Variable Name] = 'INSUNITS'")(1)("Value 1"))
        Dim drMin As DataRow = dtResults.Select("[Variable Name] = 'EXTMIN'")(0)
        ' EXTMIN matches A's row first; its three coordinates fill Value 1 to Value 3, each
        ' expected to be 0.
        Assert.Equal(m_sA & "|0|0|0", Cells(drMin, "Path and File Name", "Value 1", "Value 2", "Value 3"))
    End Sub

    <Fact>
    Public Sub PurgeAndAudit_RemovesUnusedDefinitionsAndBadReferences()
        ' The saved drawing is read as XML; a reference with handle FFFF to BLK_GONE, a block that
        ' has no definition, is added to A's model space only, giving the audit a bad reference.
        Dim xeDrawing As XElement = XElement.Load(m_sA)
        xeDrawing.Elements("Block").First(Function(x) x.@Name = "*Model_Space").Add(<AcDbBlockReference Handle="FFFF" Block="BLK_GONE"/>)
        xeDrawing.Save(m_sA)
        m_oForm.chkPurgeAll.Checked = True
        m_oForm.chkAuditAndFixErrors.Checked = True
        m_oForm.chkPurgeAllAgain.Checked = True

        ' Purge, audit and a second purge all run; both drawings still report Processed OK.
        Assert.Equal("Processed OK.|Processed OK.", Statuses(Start(m_oForm.tabPurgeAndAudit)))
        For Each sPath As String In {m_sA, m_sB}
            Dim oDoc As Object = m_oAcad.Documents.Open(sPath, True)
            ' BLK_UNUSED is purged from both drawings while BLK_EMPTY stays, being referenced; 3
            ' model-space items (BLK_A and BLK_EMPTY references and the XData line) show that A's
            ' BLK_GONE reference is gone.
            Assert.Equal("BLK_A,BLK_EMPTY", BlockNames(oDoc))
            Assert.Equal(3, oDoc.ModelSpace.Count)
        Next
    End Sub

    <Fact>
    Public Sub ListBlockDefinitions_ListsEachDefinitionAndItsEntities()
        m_oForm.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Checked = True
        m_oForm.chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked = False

        Dim dtResults As DataTable = Start(m_oForm.tabListBlockDefinitions)
        ' The header row of each definition has no object name; B's BLK_A holds 2 entities, its
        ' line and its attribute definition, and is not a layout.
        Dim drBlock As DataRow = dtResults.Select("[Path and File Name] = '" & m_sB & "' AND [Block definition name] = 'BLK_A' AND [Object name] IS NULL").Single
        Assert.Equal("2|False", Cells(drBlock, "Number of entities in block", "Is Layout"))
        ' One attribute-definition row per drawing; no purge runs here, so BLK_UNUSED's line is
        ' listed on layer 0 in both drawings.
        Assert.Equal(2, dtResults.Select("[Block definition name] = 'BLK_A' AND [Object name] = 'AcDbAttributeDefinition'").Length)
        Assert.Equal(2, dtResults.Select("[Block definition name] = 'BLK_UNUSED' AND [Object name] = 'AcDbLine' AND [Layer] = '0'").Length)
    End Sub

    <Fact>
    Public Sub RenameBlockDefinitions_RenamesTheDefinitionsNamedInTheWorkbook()
        Dim oExcel As Object = CreateObject("Excel.Application")
        Dim oBook As Object = oExcel.Workbooks.Add()
        Dim oSheet As Object = oBook.Sheets(1)
        ' Row 1 maps BLK_A to BLK_RENAMED; row 2 names BLK_NONE, which neither drawing has.
        oSheet.Cells(1, 1).Value = "BLK_A"
        oSheet.Cells(1, 2).Value = "BLK_RENAMED"
        oSheet.Cells(2, 1).Value = "BLK_NONE"
        oSheet.Cells(2, 2).Value = "BLK_X"
        Dim sBook As String = Path.Combine(m_sFolder, "Names.xls")
        oBook.SaveAs(sBook)
        oBook.Close(False)
        m_oForm.txtRenameBlockDefinitions_ExcelFile.Text = sBook
        m_oForm.txtRenameBlockDefinitions_Sheet.Text = oSheet.Name
        m_oForm.txtRenameBlockDefinitions_OldNameColumn.Text = "A"
        m_oForm.txtRenameBlockDefinitions_NewNameColumn.Text = "B"

        Dim dtResults As DataTable = Start(m_oForm.tabRenameBlockDefinitions)
        ' BLK_A is renamed once in each drawing, and the total of 2 rows shows the absent BLK_NONE
        ' adds no row.
        Assert.Equal(2, dtResults.Select("[Old block definition name] = 'BLK_A' AND [New block definition name] = 'BLK_RENAMED' AND [Status] = 'Renamed.'").Length)
        Assert.Equal(2, dtResults.Rows.Count)
        ' Closing first makes the next Open read the file the job saved.
        CloseAll()
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sA, True)
        Assert.Equal("BLK_EMPTY,BLK_RENAMED,BLK_UNUSED", BlockNames(oDoc))
        ' The Layout1 reference follows the renamed definition.
        Assert.Equal("BLK_RENAMED", oDoc.PaperSpace.Item(0).Name)
    End Sub

    <Fact>
    Public Sub ListBlockReferences_ListsEachReferenceWithItsAttributes()
        m_oForm.chkListBlockReferences_ListAttributes.Checked = True
        m_oForm.chkListBlockReferences_DetectEmptyBlockReferences.Checked = False

        Dim dtResults As DataTable = Start(m_oForm.tabListBlockReferences)
        Assert.Equal(10, dtResults.Rows.Count)
        Dim drRef As DataRow = dtResults.Select("[Path and File Name] = '" & m_sB & "' AND [Model or Paper Space] = 'Model' AND [Attribute tag] = 'TAG'").Single
        Assert.Equal("BLK_A|B|50|55", Cells(drRef, "Block reference name", "Attribute text", "X min WCS coordinate", "X center block WCS coordinate"))
        Assert.Equal(2, dtResults.Select("[Model or Paper Space] = 'Layout1' AND [Attribute tag] IS NULL").Length)
    End Sub

    <Fact>
    Public Sub ReplaceBlocks_ReplacesTheReferencesWithTheSourceDefinitions()
        ' The source drawing has the same block names, but its BLK_A holds 2 lines.
        m_oForm.txtReplaceBlocks_SourceDrawing.Text = MakeDrawing("Source", 2)
        ' The loop variable is Object because the list mixes check boxes and a radio button, and
        ' Checked is set late-bound on each.
        For Each chk As Object In {m_oForm.chkReplaceBlocks_ModelSpace, m_oForm.chkReplaceBlocks_AllPaperSpaces, m_oForm.radReplaceBlocks_PreserveExistingAttValues, m_oForm.chkReplaceBlocks_DeleteMatchedReferences, m_oForm.chkReplaceBlocks_DeleteMatchedDefinitions}
            chk.Checked = True
        Next
        m_oForm.txtReplaceBlocks_Suffix.Text = "_NEW"

        Dim dtResults As DataTable = Start(m_oForm.tabReplaceBlocks)
        ' The BLK_A references in model space and Layout1 of both drawings make 4 replacements.
        Assert.Equal(4, dtResults.Select("[Status] = 'Replaced by BLK_A_NEW.'").Length)
        ' All 3 old definitions of each drawing are deleted: 2 × 3 = 6.
        Assert.Equal(6, dtResults.Select("[Status] = 'Definition deleted.'").Length)
        CloseAll()
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sB, True)
        ' Only the suffixed definitions copied from the source remain in B.
        Assert.Equal("BLK_A_NEW,BLK_EMPTY_NEW,BLK_UNUSED_NEW", BlockNames(oDoc))
        ' Count 3 is the source's 2 lines plus the attribute definition.
        Assert.Equal(3, oDoc.Blocks.Item("BLK_A_NEW").Count)
        Dim oRef As Object = oDoc.ModelSpace.Item(1)
        ' The attribute keeps B's own value rather than the source's, as PreserveExistingAttValues
        ' asks.
        Assert.Equal("BLK_A_NEW|B", oRef.Name & "|" & oRef.GetAttributes()(0).TextString)
    End Sub

    <Fact>
    Public Sub ArrangeBlocks_LaysTheReferencesOutInOrder()
        ' The two model-space references of each drawing are counted; the one in Layout1 is not.
        Assert.Equal("2 blocks found.|2 blocks found.", Statuses(Start(m_oForm.tabArrangeBlocks)))
        CloseAll()
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sA, True)
        Dim oBlockA As Object = oDoc.ModelSpace.Item(0).InsertionPoint
        Dim oBlockEmpty As Object = oDoc.ModelSpace.Item(1).InsertionPoint
        ' BLK_A, whose line spans x 0 to 10, goes to the origin, and BLK_EMPTY follows on the same
        ' row at x 12.5.
        Assert.Equal({0.0, 0.0, 12.5, 0.0}, {CDbl(oBlockA(0)), CDbl(oBlockA(1)), CDbl(oBlockEmpty(0)), CDbl(oBlockEmpty(1))})
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_InsertsEachDefinitionWithItsNameAndStates()
        ' B is opened writable to gain a dynamic block whose visibility property has the states On
        ' and Off; Close(True) saves it before the job opens the file.
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sB, False)
        Dim oDynamic As Object = oDoc.Blocks.Add(Pt(0, 0), "BLK_DYN")
        oDynamic.AddLine(Pt(0, 0), Pt(2, 2))
        oDynamic.AddDynamicProperty("Visibility1", "On", New Object() {"On", "Off"})
        oDoc.Close(True)
        m_oForm.txtInsertAllBlocks_OffsetBetweenBlocks.Text = "5"
        m_oForm.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Text = "2"
        m_oForm.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Text = "10"
        m_oForm.txtInsertAllBlocks_Height_BlockName.Text = "1"
        m_oForm.txtInsertAllBlocks_Height_BlockState.Text = "0.5"
        For Each chk As CheckBox In {m_oForm.chkInsertAllBlocks_SkipStarBlocks, m_oForm.chkInsertAllBlocks_InsertTextWithBlockNames, m_oForm.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates, m_oForm.chkInsertAllBlocks_InsertDynStatesNames}
            chk.Checked = True
        Next

        ' A inserts its 3 plain definitions; B adds BLK_DYN once and then once per state, giving
        ' 6; star blocks such as model space are skipped.
        Assert.Equal("3 blocks inserted.|6 blocks inserted.", Statuses(Start(m_oForm.tabInsertAllBlocks)))
        oDoc = m_oAcad.Documents.Open(m_sB, True)
        Dim lstTexts As New List(Of String)
        For Each oEnt As Object In oDoc.ModelSpace
            If oEnt.ObjectName = "AcDbText" Then lstTexts.Add(oEnt.TextString & "@" & oEnt.InsertionPoint(0))
        Next
        ' Each name sits at its block's x: BLK_A at 0, then 0 + 10 wide + 5 gap = 15 for
        ' BLK_EMPTY, 15 + 0 + 5 = 20 for BLK_UNUSED, and 20 + 1 + 5 = 26 for BLK_DYN, whose state
        ' names share that x.
        Assert.Equal({"BLK_A@0", "BLK_EMPTY@15", "BLK_UNUSED@20", "BLK_DYN@26", "On@26", "Off@26"}, lstTexts)
        ' The 3 entities MakeDrawing put in model space plus 6 inserted references make 9 non-text
        ' entities.
        Assert.Equal(9, oDoc.ModelSpace.Count - lstTexts.Count)
        ' The second-last entity, just before the final state name, is the reference shown in
        ' state Off.
        Assert.Equal("Off", oDoc.ModelSpace.Item(oDoc.ModelSpace.Count - 2).GetDynamicBlockProperties()(0).Value)
    End Sub

    <Fact>
    Public Sub ListXData_ListsTheDataOfTheApplication()
        m_oForm.txtListXData_ApplicationName.Text = "MYAPP"

        Dim dtResults As DataTable = Start(m_oForm.tabListXData)
        ' The one line in each drawing carries two XData items, the application name and a string,
        ' so 2 drawings give 4 rows.
        Assert.Equal(4, dtResults.Rows.Count)
        Dim drData As DataRow = dtResults.Select("[Path and File Name] = '" & m_sB & "' AND [Data Type] = '1000'").Single
        ' B's string item belongs to the line and holds the drawing's name.
        Assert.Equal("AcDbLine|B", Cells(drData, "Object Name", "Data Value"))
    End Sub

    <Fact>
    Public Sub ImportPageSetup_CopiesTheChosenSetupsFromTheActiveDrawing()
        ' The Source drawing is left open and active; the page setups are read from it.
        m_oAcad.Documents.Open(MakeDrawing("Source"), True)
        m_oForm.tabJobs.SelectedTab = m_oForm.tabImportPageSetups
        m_oForm.btnReadPageSetups.PerformClick()
        m_oForm.dgvPageSetups.ClearSelection()
        ' Only "Source Setup" is selected, so only it is copied into A and B.
        m_oForm.dgvPageSetups.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells(0).Value = "Source Setup").Selected = True

        Assert.Equal("Processed OK.|Processed OK.", Statuses(Start(m_oForm.tabImportPageSetups)))
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sA, True)
        ' The copy in A keeps the source's A3 paper.
        Assert.Equal(A3, oDoc.PlotConfigurations.Item("Source Setup").CanonicalMediaName)
    End Sub

    <Fact>
    Public Sub AllOpenDrawings_RunsTheJobOnEachDrawingOpenInAutoCAD()
        CloseAll()
        ' Both drawings are opened writable and left open; the job then takes its drawings from
        ' AutoCAD rather than from lstFiles, which still lists them.
        m_oAcad.Documents.Open(m_sA, False)
        m_oAcad.Documents.Open(m_sB, False)
        m_oForm.tabFileSelection.SelectedTab = m_oForm.tabAllOpenDrawings
        m_oForm.txtListXData_ApplicationName.Text = "MYAPP"

        Dim dtResults As DataTable = Start(m_oForm.tabListXData)
        ' Distinct path values in row order must be A then B, the order they were opened in.
        Assert.Equal({m_sA, m_sB}, dtResults.Rows.Cast(Of DataRow).Select(Function(dr) dr("Path and File Name").ToString).Distinct)
    End Sub

#End Region

#Region " Errors "

    <Fact>
    Public Sub Errors_AreReportedInTheRowsAndTheExitCaptionStopsTheRun()
        Dim sNotADrawing As String = Path.Combine(m_sFolder, "Text.dwg")
        File.WriteAllText(sNotADrawing, "not a drawing")
        m_oForm.lstFiles.Items.Clear()
        ' A missing path, a text file named .dwg and A; one failing file must not stop the rows
        ' after it.
        m_oForm.lstFiles.Items.AddRange({Path.Combine(m_sFolder, "Missing.dwg"), sNotADrawing, m_sA})
        m_oForm.chkPurgeAll.Checked = True

        Assert.Equal("File not found.|Cannot open file.|Processed OK.", Statuses(Start(m_oForm.tabPurgeAndAudit)))

        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        ' A direct batch opens B outside any job, so its plot-style check can be called on its
        ' own.
        Assert.True(oBatch.OpenDWG(m_sB, True))
        ' The mismatch is returned as a message naming the table, not raised as an exception.
        Assert.Equal("The selected Plot Style does not match the type of drawing! (acad.stb)", oBatch.SetPlotStyleTable("", "acad.stb"))

        ' While a job runs ("Stop"), Start does nothing; once the caption reads "Exit", a job's loop stops.
        m_oForm.btnExit.Text = "Stop"
        ' With the caption "Stop" the click starts nothing, so the grid still holds the 3 rows of
        ' the purge run.
        m_oForm.btnStart.PerformClick()
        Assert.Equal(3, Results.Rows.Count)
        m_oForm.btnExit.Text = "Exit"
        ' With the caption "Exit" the loop stops before the first drawing: the call still returns
        ' True, both rows stay Pending, and the grid now shows an empty table.
        Assert.True(oBatch.StartBatch_List_XData())
        Assert.Equal("Pending.|Pending.", Statuses(oBatch.dtFiles))
        Assert.Equal(0, Results.Rows.Count)
    End Sub

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Builds one drawing as the class summary describes, saves it into the test folder and returns
    ''' its path; iLines adds lines at y = 1 to iLines, each from x 0 to 10, so BLK_A is always 10
    ''' wide.
    ''' </summary>
    Private Function MakeDrawing(ByVal sName As String, Optional ByVal iLines As Integer = 1) As String
        Dim oDoc As Object = m_oAcad.Documents.Add()
        Dim oBlock As Object = oDoc.Blocks.Add(Pt(0, 0), "BLK_A")
        For i As Integer = 1 To iLines
            oBlock.AddLine(Pt(0, i), Pt(10, i))
        Next
        ' Height 1, mode 0, prompt "Tag", tag TAG and default text; each reference then overwrites
        ' the text.
        oBlock.AddAttribute(1, 0, "Tag", Pt(0, 0), "TAG", "default")
        oDoc.Blocks.Add(Pt(0, 0), "BLK_EMPTY")
        oDoc.Blocks.Add(Pt(0, 0), "BLK_UNUSED").AddLine(Pt(0, 0), Pt(1, 1))
        ' With the line spanning 0 to 10, a reference at 50,50 reaches from x 50 to 60, centre 55,
        ' which ListBlockReferences expects.
        Dim oRef As Object = oDoc.ModelSpace.InsertBlock(Pt(50, 50), "BLK_A", 1, 1, 1, 0)
        oRef.GetAttributes()(0).TextString = sName
        oDoc.ModelSpace.InsertBlock(Pt(-20, 30), "BLK_EMPTY", 1, 1, 1, 0)
        oDoc.PaperSpace.InsertBlock(Pt(5, 5), "BLK_A", 1, 1, 1, 0)
        ' The application name MYAPP is followed by one string holding the drawing's name, so each
        ' drawing has one line with two XData items.
        oDoc.ModelSpace.AddLine(Pt(0, 0), Pt(100, 0)).SetXData(New Short() {1001, 1000}, New Object() {"MYAPP", sName})
        ' False makes it a layout page setup named after the drawing, such as "Source Setup".
        oDoc.PlotConfigurations.Add(sName & " Setup", False).CanonicalMediaName = A3
        Dim sPath As String = Path.Combine(m_sFolder, sName & ".dwg")
        oDoc.SaveAs(sPath)
        ' The document is closed after SaveAs, so every test opens the file from disk.
        oDoc.Close(False)
        Return sPath
    End Function

    ''' <summary>
    ''' The table has the columns a batch reads from dtFiles; Date stays empty and every path starts
    ''' Pending.
    ''' </summary>
    Private Function NewBatch(ByVal ParamArray sPaths() As String) As clsBatch
        Dim dtFiles As New DataTable
        dtFiles.Columns.Add("Path and File Name", GetType(String))
        dtFiles.Columns.Add("Status", GetType(String))
        dtFiles.Columns.Add("Date", GetType(Date))
        For Each sPath As String In sPaths
            dtFiles.Rows.Add(sPath, "Pending.")
        Next
        Return New clsBatch(m_oForm) With {.dtFiles = dtFiles}
    End Function

    ''' <summary>
    ''' Picks the job's tab and clicks Start, as a user does; returns the table the results grid shows.
    ''' </summary>
    Private Function Start(ByVal tabJob As TabPage) As DataTable
        m_oForm.tabJobs.SelectedTab = tabJob
        ' A click while the caption reads "Stop" is ignored, so a wrong caption would make the
        ' test read stale results.
        Assert.Equal("Exit", m_oForm.btnExit.Text)
        m_oForm.btnStart.PerformClick()
        ' The results are read as soon as PerformClick returns, so the job must have finished by
        ' then.
        Return Results()
    End Function

    Private Function Results() As DataTable
        ' The grid's DataSource is returned as the table of the last job that filled it.
        Return m_oForm.UserDGV1_BatchResults.DataGridView1.DataSource
    End Function

    Private Shared Function Statuses(ByVal dtFiles As DataTable) As String
        ' For example, two printed drawings give "Printed OK.|Printed OK.".
        Return String.Join("|", dtFiles.Rows.Cast(Of DataRow).Select(Function(dr) dr("Status").ToString))
    End Function

    Private Function ZipEntries(ByVal sZip As String) As String()
        Using oZip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(Path.Combine(m_sFolder, sZip))
            ' Names are sorted so archive order does not matter, and ToArray runs before the Using
            ' closes the archive.
            Return oZip.EntryFileNames.OrderBy(Function(s) s).ToArray
        End Using
    End Function

    Private Shared Function Cells(ByVal dr As DataRow, ByVal ParamArray sColumns() As String) As String
        ' Values are joined with "|" in the column order given; an empty DBNull cell becomes "".
        Return String.Join("|", sColumns.Select(Function(s) dr(s).ToString))
    End Function

    Private Shared Function BlockNames(ByVal oDoc As Object) As String
        Dim lstNames As New List(Of String)
        For Each oBlock As Object In oDoc.Blocks
            ' Model and paper space are layout blocks and are left out; sorting makes the result
            ' independent of the collection's order.
            If Not oBlock.IsLayout Then lstNames.Add(oBlock.Name)
        Next
        lstNames.Sort()
        Return String.Join(",", lstNames)
    End Function

    ''' <summary>
    ''' Closes every drawing without saving: the editing jobs save their drawings themselves.
    ''' </summary>
    Private Sub CloseAll()
        For Each oDoc As Object In m_oAcad.Documents
            oDoc.Close(False)
        Next
    End Sub

    Private Shared Function Pt(ByVal dX As Double, ByVal dY As Double) As Double()
        ' AutoCAD's methods take a point as three doubles; z is always 0.
        Return New Double() {dX, dY, 0}
    End Function

#End Region

End Class
