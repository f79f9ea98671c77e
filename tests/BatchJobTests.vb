Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Batch_Plot_DWG

''' <summary>
''' The batch jobs of clsBatch, run as the main window runs them over two drawings of the file list
''' (A and B): each has BLK_A (a line and the attribute TAG) referenced in model space (TAG holds the
''' drawing's name) and in Layout1, BLK_EMPTY referenced in model space, BLK_UNUSED referenced nowhere,
''' a line with XData of MYAPP and the page setup "&lt;name&gt; Setup" on A3.
''' </summary>
<Collection("AutoCAD")>
Public Class BatchJobTests
    Implements IDisposable

    Private Const A3 As String = "ISO_full_bleed_A3_(297.00_x_420.00_MM)"
    Private ReadOnly m_oAcad As Object = CreateObject("AutoCAD.Application")
    Private ReadOnly m_sFolder As String = Path.Combine(Path.GetTempPath(), "BatchJobTests", Guid.NewGuid.ToString("N"))
    Private ReadOnly m_oForm As New Form1
    Private ReadOnly m_sA As String
    Private ReadOnly m_sB As String

    Public Sub New()
        Directory.CreateDirectory(m_sFolder)
        CloseAll(False)
        m_sA = MakeDrawing("A")
        m_sB = MakeDrawing("B")
        Dim oTabs As Object = Ctl("tabFileSelection")
        For Each oPage As TabPage In oTabs.TabPages
            If oPage.Text <> "Active Drawing" AndAlso oPage.Text <> "All Open Drawings" Then oTabs.SelectedTab = oPage
        Next
        Ctl("btnExit").Text = "Stop"
        Ctl("txtPlotOffset_X").Text = "0"
        Ctl("txtPlotOffset_Y").Text = "0"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll(False)
        m_oForm.Dispose()
    End Sub

#Region " Jobs "

    <Fact>
    Public Sub Plot_PlotsEachDrawingOnTheDevice()
        Environment.SetEnvironmentVariable("ACAD_STANDIN_PLOTLOG_DIR", m_sFolder)
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        oBatch.dtFiles.Columns.Add("Status", GetType(String))
        oBatch.dtFiles.Columns.Add("Date", GetType(Date))
        For Each dr As DataRow In oBatch.dtFiles.Rows
            dr("Status") = "Pending."
        Next
        oBatch.sPrinterName = "DWG To PDF.pc3"
        oBatch.sPaperName = A3
        oBatch.iPlotArea = AcPlotType.acExtents
        oBatch.iNumberCopies = 1
        Ctl("Option21").Checked = True
        oBatch.m_cntrPrintSheetOptions = Ctl("Option21").Parent.Controls
        Ctl("radAutoSelectOrientation").Checked = True
        Ctl("chkUse_Spooler").Checked = False

        Assert.True(oBatch.StartBatchPrint())
        Assert.Equal("Printed OK.|Printed OK.", Statuses(oBatch))
        Dim sLog() As String = File.ReadAllLines(Path.Combine(m_sFolder, "AcadPlot.log"))
        Assert.Equal(2, sLog.Length)
        Assert.StartsWith("Drawing=" & m_sA & ";Layout=Model;Copies=1;ConfigName=DWG To PDF.pc3;CanonicalMediaName=" & A3, sLog(0))
        Assert.Contains("PlotRotation=0;PlotType=1", sLog(1))
        Assert.Contains("Drawing=" & m_sB, sLog(1))
    End Sub

    <Fact>
    Public Sub Export_WritesAFileForEachDrawing()
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        oBatch.sPrinterName = "DWG To DXF"
        oBatch.sPaperName = "A4"
        oBatch.sExportedFileLocation = m_sFolder & Path.DirectorySeparatorChar

        Assert.True(oBatch.StartBatchExport())
        Assert.Equal("Exported OK.|Exported OK.", Statuses(oBatch))
        Assert.Contains("AcDbBlockReference", File.ReadAllText(Path.Combine(m_sFolder, "A.dxf")))
        Assert.True(File.Exists(Path.Combine(m_sFolder, "B.dxf")))
    End Sub

    <Fact>
    Public Sub Zip_PutsTheDrawingsInOneArchive()
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        oBatch.sZipFileLocation = m_sFolder & Path.DirectorySeparatorChar
        oBatch.sZipFileName = "Drawings"

        Assert.True(oBatch.StartBatchZip())
        Assert.Equal("Zipped OK.|Zipped OK.", Statuses(oBatch))
        Using oZip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(Path.Combine(m_sFolder, "Drawings.zip"))
            Assert.Equal({"A.dwg", "B.dwg"}, oZip.EntryFileNames.OrderBy(Function(s) s))
        End Using
    End Sub

    <Fact>
    Public Sub SystemVariables_ListsEachVariableOfTheShippedList()
        Dim sList As String = SourceFile("002_BatchPlotDWG/src/System_Variables.xml")
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)

        Assert.True(oBatch.StartBatch_System_Variables(sList.Substring(0, sList.Length - 4)))
        Assert.Equal("Read OK.|Read OK.", Statuses(oBatch))
        Dim dsList As New DataSet
        dsList.ReadXml(sList)
        Assert.Equal(2 * dsList.Tables("Data").Rows.Count, Results.Rows.Count)
        Assert.Equal("1", Results.Select("[Variable Name] = 'INSUNITS'")(1)("Value 1"))
        Dim drMin As DataRow = Results.Select("[Variable Name] = 'EXTMIN'")(0)
        Assert.Equal(m_sA & "|0|0|0", Cells(drMin, "Path and File Name", "Value 1", "Value 2", "Value 3"))
    End Sub

    <Fact>
    Public Sub PurgeAndAudit_RemovesUnusedDefinitionsAndBadReferences()
        Dim xeDrawing As XElement = XElement.Load(m_sA)
        xeDrawing.Elements("Block").First(Function(x) x.@Name = "*Model_Space").Add(<AcDbBlockReference Handle="FFFF" Block="BLK_GONE"/>)
        xeDrawing.Save(m_sA)
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        Ctl("chkPurgeAll").Checked = True
        Ctl("chkAuditAndFixErrors").Checked = True
        Ctl("chkPurgeAllAgain").Checked = True

        Assert.True(oBatch.StartBatch_Purge_And_Audit())
        Assert.Equal("Processed OK.|Processed OK.", Statuses(oBatch))
        For Each sPath As String In {m_sA, m_sB}
            Dim oDoc As Object = m_oAcad.Documents.Open(sPath, True)
            Assert.Equal("BLK_A,BLK_EMPTY", BlockNames(oDoc))
            Assert.Equal(3, oDoc.ModelSpace.Count)
        Next
    End Sub

    <Fact>
    Public Sub ListBlockDefinitions_ListsEachDefinitionAndItsEntities()
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        Ctl("chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks").Checked = True

        Assert.True(oBatch.StartBatch_List_Block_Definitions())
        Assert.Equal("Read OK.|Read OK.", Statuses(oBatch))
        Dim drBlock As DataRow = Results.Select("[Path and File Name] = '" & m_sB & "' AND [Block definition name] = 'BLK_A' AND [Object name] IS NULL").Single
        Assert.Equal("2|False", Cells(drBlock, "Number of entities in block", "Is Layout"))
        Assert.Equal(2, Results.Select("[Block definition name] = 'BLK_A' AND [Object name] = 'AcDbAttributeDefinition'").Length)
        Assert.Equal(2, Results.Select("[Block definition name] = 'BLK_UNUSED' AND [Object name] = 'AcDbLine' AND [Layer] = '0'").Length)
    End Sub

    <Fact>
    Public Sub RenameBlockDefinitions_RenamesTheDefinitionsNamedInTheWorkbook()
        Dim oExcel As Object = CreateObject("Excel.Application")
        Dim oBook As Object = oExcel.Workbooks.Add()
        Dim oSheet As Object = oBook.Sheets(1)
        oSheet.Cells(1, 1).Value = "BLK_A"
        oSheet.Cells(1, 2).Value = "BLK_RENAMED"
        oSheet.Cells(2, 1).Value = "BLK_NONE"
        oSheet.Cells(2, 2).Value = "BLK_X"
        Dim sBook As String = Path.Combine(m_sFolder, "Names.xls")
        oBook.SaveAs(sBook)
        oBook.Close(False)
        Ctl("txtRenameBlockDefinitions_ExcelFile").Text = sBook
        Ctl("txtRenameBlockDefinitions_Sheet").Text = oSheet.Name
        Ctl("txtRenameBlockDefinitions_OldNameColumn").Text = "A"
        Ctl("txtRenameBlockDefinitions_NewNameColumn").Text = "B"
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)

        Assert.True(oBatch.StartBatch_Rename_Block_Definitions())
        Assert.Equal(2, Results.Select("[Old block definition name] = 'BLK_A' AND [New block definition name] = 'BLK_RENAMED' AND [Status] = 'Renamed.'").Length)
        Assert.Equal(2, Results.Rows.Count)
        CloseAll(True)
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sA, True)
        Assert.Equal("BLK_EMPTY,BLK_RENAMED,BLK_UNUSED", BlockNames(oDoc))
        Assert.Equal("BLK_RENAMED", oDoc.PaperSpace.Item(0).Name)
    End Sub

    <Fact>
    Public Sub ListBlockReferences_ListsEachReferenceWithItsAttributes()
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        Ctl("chkListBlockReferences_ListAttributes").Checked = True

        Assert.True(oBatch.StartBatch_List_Block_References())
        Assert.Equal("Read OK.|Read OK.", Statuses(oBatch))
        Assert.Equal(10, Results.Rows.Count)
        Dim drRef As DataRow = Results.Select("[Path and File Name] = '" & m_sB & "' AND [Model or Paper Space] = 'Model' AND [Attribute tag] = 'TAG'").Single
        Assert.Equal("BLK_A|B|50|55", Cells(drRef, "Block reference name", "Attribute text", "X min WCS coordinate", "X center block WCS coordinate"))
        Assert.Equal(2, Results.Select("[Model or Paper Space] = 'Layout1' AND [Attribute tag] IS NULL").Length)
    End Sub

    <Fact>
    Public Sub ReplaceBlocks_ReplacesTheReferencesWithTheSourceDefinitions()
        Dim sSource As String = MakeDrawing("Source", 2)
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        Ctl("txtReplaceBlocks_SourceDrawing").Text = sSource
        For Each sName As String In {"chkReplaceBlocks_ModelSpace", "chkReplaceBlocks_AllPaperSpaces", "radReplaceBlocks_PreserveExistingAttValues", "chkReplaceBlocks_DeleteMatchedReferences", "chkReplaceBlocks_DeleteMatchedDefinitions"}
            Ctl(sName).Checked = True
        Next
        Ctl("txtReplaceBlocks_Suffix").Text = "_NEW"

        Assert.True(oBatch.StartBatch_Replace_Blocks())
        Assert.Equal("Read OK.|Read OK.", Statuses(oBatch))
        Assert.Equal(4, Results.Select("[Status] = 'Replaced by BLK_A_NEW.'").Length)
        Assert.Equal(6, Results.Select("[Status] = 'Definition deleted.'").Length)
        CloseAll(True)
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sB, True)
        Assert.Equal("BLK_A_NEW,BLK_EMPTY_NEW,BLK_UNUSED_NEW", BlockNames(oDoc))
        Assert.Equal(3, oDoc.Blocks.Item("BLK_A_NEW").Count)
        Dim oRef As Object = oDoc.ModelSpace.Item(1)
        Assert.Equal("BLK_A_NEW|B", oRef.Name & "|" & oRef.GetAttributes()(0).TextString)
    End Sub

    <Fact>
    Public Sub ArrangeBlocks_LaysTheReferencesOutInOrder()
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)

        Assert.True(oBatch.StartBatch_Arrange_Blocks())
        Assert.Equal("2 blocks found.|2 blocks found.", Statuses(oBatch))
        CloseAll(True)
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sA, True)
        Dim oBlockA As Object = oDoc.ModelSpace.Item(0).InsertionPoint
        Dim oBlockEmpty As Object = oDoc.ModelSpace.Item(1).InsertionPoint
        Assert.Equal({0.0, 0.0, 12.5, 0.0}, {CDbl(oBlockA(0)), CDbl(oBlockA(1)), CDbl(oBlockEmpty(0)), CDbl(oBlockEmpty(1))})
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_InsertsEachDefinitionWithItsNameAndStates()
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sB, False)
        Dim oDynamic As Object = oDoc.Blocks.Add(Pt(0, 0), "BLK_DYN")
        oDynamic.AddLine(Pt(0, 0), Pt(2, 2))
        oDynamic.AddDynamicProperty("Visibility1", "On", New Object() {"On", "Off"})
        oDoc.Close(True)
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        Ctl("txtInsertAllBlocks_OffsetBetweenBlocks").Text = "5"
        Ctl("txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames").Text = "2"
        Ctl("txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates").Text = "10"
        Ctl("txtInsertAllBlocks_Height_BlockName").Text = "1"
        Ctl("txtInsertAllBlocks_Height_BlockState").Text = "0.5"
        Ctl("chkInsertAllBlocks_SkipStarBlocks").Checked = True
        Ctl("chkInsertAllBlocks_InsertTextWithBlockNames").Checked = True
        Ctl("chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates").Checked = True
        Ctl("chkInsertAllBlocks_InsertDynStatesNames").Checked = True

        Assert.True(oBatch.StartBatch_Insert_All_Blocks())
        Assert.Equal("3 blocks inserted.|6 blocks inserted.", Statuses(oBatch))
        oDoc = m_oAcad.Documents.Open(m_sB, True)
        Dim lstTexts As New List(Of String)
        For Each oEnt As Object In oDoc.ModelSpace
            If oEnt.ObjectName = "AcDbText" Then lstTexts.Add(oEnt.TextString & "@" & oEnt.InsertionPoint(0))
        Next
        Assert.Equal({"BLK_A@0", "BLK_EMPTY@15", "BLK_UNUSED@20", "BLK_DYN@26", "On@26", "Off@26"}, lstTexts)
        Assert.Equal(9, oDoc.ModelSpace.Count - lstTexts.Count)
        Assert.Equal("Off", oDoc.ModelSpace.Item(oDoc.ModelSpace.Count - 2).GetDynamicBlockProperties()(0).Value)
    End Sub

    <Fact>
    Public Sub ListXData_ListsTheDataOfTheApplication()
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)
        Ctl("txtListXData_ApplicationName").Text = "MYAPP"

        Assert.True(oBatch.StartBatch_List_XData())
        Assert.Equal("Read OK.|Read OK.", Statuses(oBatch))
        Assert.Equal(4, Results.Rows.Count)
        Dim drData As DataRow = Results.Select("[Path and File Name] = '" & m_sB & "' AND [Data Type] = '1000'").Single
        Assert.Equal("AcDbLine|B", Cells(drData, "Object Name", "Data Value"))
    End Sub

    <Fact>
    Public Sub ImportPageSetup_CopiesTheChosenSetupsFromTheActiveDrawing()
        Dim sSource As String = MakeDrawing("Source")
        m_oAcad.Documents.Open(sSource, True)
        Dim dgvSetups As New DataGridView
        dgvSetups.Columns.Add("Page Setup Name", "Page Setup Name")
        dgvSetups.Rows.Add("Source Setup")
        dgvSetups.Rows(0).Selected = True
        Dim oBatch As clsBatch = NewBatch(m_sA, m_sB)

        Assert.True(oBatch.StartBatch_Import_Page_Setup(dgvSetups))
        Assert.Equal("Processed OK.|Processed OK.", Statuses(oBatch))
        Dim oDoc As Object = m_oAcad.Documents.Open(m_sA, True)
        Assert.Equal(A3, oDoc.PlotConfigurations.Item("Source Setup").CanonicalMediaName)
    End Sub

#End Region

#Region " Errors "

    <Fact>
    Public Sub Errors_AreReportedInTheRowsAndTheExitCaptionStopsTheRun()
        Dim sNotADrawing As String = Path.Combine(m_sFolder, "Text.dwg")
        File.WriteAllText(sNotADrawing, "not a drawing")
        Dim oBatch As clsBatch = NewBatch(Path.Combine(m_sFolder, "Missing.dwg"), sNotADrawing, m_sA)
        Ctl("chkPurgeAll").Checked = True

        Assert.True(oBatch.StartBatch_Purge_And_Audit())
        Assert.Equal("File not found.|Cannot open file.|Processed OK.", Statuses(oBatch))

        Assert.True(oBatch.OpenDWG(m_sB, True))
        Assert.Equal("The selected Plot Style does not match the type of drawing! (acad.stb)", oBatch.SetPlotStyleTable("", "acad.stb"))

        Ctl("btnExit").Text = "Exit"
        oBatch = NewBatch(m_sA, m_sB)
        Assert.True(oBatch.StartBatch_List_XData())
        Assert.Equal("Pending.|Pending.", Statuses(oBatch))
        Assert.Equal(0, Results.Rows.Count)
    End Sub

#End Region

#Region " Helpers "

    Private Function MakeDrawing(ByVal sName As String, Optional ByVal iLines As Integer = 1) As String
        Dim oDoc As Object = m_oAcad.Documents.Add()
        Dim oBlock As Object = oDoc.Blocks.Add(Pt(0, 0), "BLK_A")
        For i As Integer = 1 To iLines
            oBlock.AddLine(Pt(0, i), Pt(10, i))
        Next
        oBlock.AddAttribute(1, 0, "Tag", Pt(0, 0), "TAG", "default")
        oDoc.Blocks.Add(Pt(0, 0), "BLK_EMPTY")
        oDoc.Blocks.Add(Pt(0, 0), "BLK_UNUSED").AddLine(Pt(0, 0), Pt(1, 1))
        Dim oRef As Object = oDoc.ModelSpace.InsertBlock(Pt(50, 50), "BLK_A", 1, 1, 1, 0)
        oRef.GetAttributes()(0).TextString = sName
        oDoc.ModelSpace.InsertBlock(Pt(-20, 30), "BLK_EMPTY", 1, 1, 1, 0)
        oDoc.PaperSpace.InsertBlock(Pt(5, 5), "BLK_A", 1, 1, 1, 0)
        oDoc.ModelSpace.AddLine(Pt(0, 0), Pt(100, 0)).SetXData(New Short() {1001, 1000}, New Object() {"MYAPP", sName})
        oDoc.PlotConfigurations.Add(sName & " Setup", False).CanonicalMediaName = A3
        Dim sPath As String = Path.Combine(m_sFolder, sName & ".dwg")
        oDoc.SaveAs(sPath)
        oDoc.Close(False)
        Return sPath
    End Function

    Private Function NewBatch(ByVal ParamArray sPaths() As String) As clsBatch
        Dim dtFiles As New DataTable
        dtFiles.Columns.Add("Path and File Name", GetType(String))
        For Each sPath As String In sPaths
            dtFiles.Rows.Add(sPath)
        Next
        Return New clsBatch(m_oForm) With {.dtFiles = dtFiles}
    End Function

    Private Function Ctl(ByVal sName As String) As Object
        Return m_oForm.Controls.Find(sName, True)(0)
    End Function

    Private Function Results() As DataTable
        Return Ctl("UserDGV1_BatchResults").Controls.Find("DataGridView1", True)(0).DataSource
    End Function

    Private Shared Function Statuses(ByVal oBatch As clsBatch) As String
        Return String.Join("|", oBatch.dtFiles.Rows.Cast(Of DataRow).Select(Function(dr) dr("Status").ToString))
    End Function

    Private Shared Function Cells(ByVal dr As DataRow, ByVal ParamArray sColumns() As String) As String
        Return String.Join("|", sColumns.Select(Function(s) dr(s).ToString))
    End Function

    Private Shared Function BlockNames(ByVal oDoc As Object) As String
        Dim lstNames As New List(Of String)
        For Each oBlock As Object In oDoc.Blocks
            If Not oBlock.IsLayout Then lstNames.Add(oBlock.Name)
        Next
        lstNames.Sort()
        Return String.Join(",", lstNames)
    End Function

    Private Sub CloseAll(ByVal bSave As Boolean)
        For Each oDoc As Object In m_oAcad.Documents
            oDoc.Close(bSave)
        Next
    End Sub

    Private Shared Function Pt(ByVal dX As Double, ByVal dY As Double) As Double()
        Return New Double() {dX, dY, 0}
    End Function

    ''' <summary>
    ''' A file of the project, found from the test's folder upwards.
    ''' </summary>
    Private Shared Function SourceFile(ByVal sRelative As String) As String
        Dim oFolder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(oFolder.FullName, sRelative))
            oFolder = oFolder.Parent
        Loop
        Return Path.Combine(oFolder.FullName, sRelative)
    End Function

#End Region

End Class
