' Runs batch jobs over the drawings listed in dtFiles: plotting, exporting, zipping, reading
' system variables, purge and audit, listing, renaming, replacing, arranging and inserting blocks,
' listing extended data, and importing page setups. Most jobs use the same per-row loop. The
' drawing is opened when the selected tab lists files on disk, rows whose open failed are skipped,
' and an inherited drawing operation runs. The loop then writes Status and date, and closes the
' drawing when the loop opened it. Status strings are the per-row state that later steps test. The
' results grid is bound either to dtFiles or to an empty schema copy that the listing jobs fill.
#Region " Imports "

Imports Base
Imports Growl_Notification

#End Region

''' <summary>
''' Adds batch loops on top of the late-bound plotting base class, which supplies the drawing
''' operations called here (opening, closing, plotting, layout and block work); the constructor
''' hands the form to that base as well.
''' </summary>
Public Class clsBatch
    Inherits clsAcadPlotLateBind

#Region " Variable Declaration "

    ''' <summary>
    ''' Form that supplies every option read during a batch (tabs, checkboxes, text boxes, radio
    ''' buttons, the exit button) and hosts the results grid; set once in the constructor.
    ''' </summary>
    Dim m_oForm1 As Form1

    ''' <summary>
    ''' Replaced by a new instance at the start of each zip run, and again for each file when
    ''' zipping individually; declared WithEvents so this class can handle its events.
    ''' </summary>
    Private WithEvents m_cIonicZip As clsIonicZip

    ''' <summary>
    ''' Rows to process; every row needs a 'Path and File Name' value. The batch methods add
    ''' 'Status', 'Date' and, for listing jobs, result columns to this same table, so its schema
    ''' grows with the jobs run on it.
    ''' </summary>
    Private m_dtFiles As DataTable
    ''' <summary>
    ''' Device name passed to Set_PlotterName and to the file-plot, splice and spooling calls; in
    ''' export it is also compared with the five names that take the Export route instead of
    ''' plotting.
    ''' </summary>
    Private m_sPrinterName As String
    ''' <summary>
    ''' Paper size assigned after the plotter is set; print skips it when the drawing's saved size
    ''' is kept, export always assigns it.
    ''' </summary>
    Private m_sPaperName As String
    ''' <summary>
    ''' Plot area value; print compares it with the AcPlotType window and view values to decide
    ''' whether the centering option is applied.
    ''' </summary>
    Private m_iPlotArea As Integer
    Private m_dScale As Double
    Private m_iSheetNumber As Integer
    ''' <summary>
    ''' Copies made only on the spooler route of print; zero or a negative value makes that loop run
    ''' no times.
    ''' </summary>
    Private m_iNumberCopies As Int16
    Private m_bExport As Boolean
    ''' <summary>
    ''' Controls scanned by print for the checked radio button whose name (Option21 to Option25)
    ''' chooses which spaces and layouts are plotted; public so the caller can assign the option
    ''' panel's collection.
    ''' </summary>
    Public m_cntrPrintSheetOptions As System.Windows.Forms.Control.ControlCollection

    Private m_bSaveToCATIA As Boolean
    Private m_bSaveToDWG As Boolean
    Private m_bSaveToDXF As Boolean
    Private m_bSaveToeDrawings As Boolean
    Private m_bSaveToIGES As Boolean
    Private m_bSaveToJPG As Boolean
    Private m_bSaveToPDF As Boolean
    Private m_bSaveToSTEP As Boolean
    Private m_bSaveToSTL As Boolean
    Private m_bSaveToTIF As Boolean
    Private m_bUseInitialFileLocationExport As Boolean
    Private m_sExportedFileLocation As String
    ''' <summary>
    ''' When True, print keeps each layout's own paper instead of assigning m_sPaperName.
    ''' </summary>
    Private m_bUseSizeSavedInDoc As Boolean
    Private m_bScaleToFit As Boolean

    ''' <summary>
    ''' Archive name: in single-archive mode '.zip' is appended to it; in individual mode it is
    ''' overwritten for each file with that drawing's base name plus '.zip'.
    ''' </summary>
    Private m_sZipFileName As String
    Private m_bZipFilesIndividually As Boolean
    Private m_bUseInitialFileLocationZip As Boolean
    ''' <summary>
    ''' Folder prefix joined to the archive name by plain string concatenation, so it needs a
    ''' trailing path separator to produce a path inside that folder.
    ''' </summary>
    Private m_sZipFileLocation As String

    ''' <summary>
    ''' Excel helper used only by the rename job to read old and new block names from a worksheet.
    ''' </summary>
    Private m_cExcel As New clsExcel

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' The form is passed to the base class and also kept here; every batch method reads its
    ''' controls, so it must be fully built before any batch starts.
    ''' </summary>
    Public Sub New(ByRef oForm1 As Form1)
        MyBase.New(oForm1)
        m_oForm1 = oForm1
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' SetUserDGV1_BatchResults binds the grid to this table, so it must be assigned before any
    ''' batch method is called.
    ''' </summary>
    Public Property dtFiles() As System.Data.DataTable
        Get
            Return m_dtFiles
        End Get
        Set(value As System.Data.DataTable)
            m_dtFiles = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the value is read only inside this class.
    ''' </summary>
    Public WriteOnly Property sPrinterName() As String
        Set(ByVal Value As String)
            m_sPrinterName = Value
        End Set
    End Property

    Public Property sPaperName() As String
        Get
            Return m_sPaperName
        End Get
        Set(ByVal Value As String)
            m_sPaperName = Value
        End Set
    End Property

    Public Property iPlotArea() As Integer
        Get
            Return m_iPlotArea
        End Get
        Set(ByVal Value As Integer)
            m_iPlotArea = Value
        End Set
    End Property

    Public Property iNumberCopies() As Int16
        Get
            Return m_iNumberCopies
        End Get
        Set(ByVal Value As Int16)
            m_iNumberCopies = Value
        End Set
    End Property

    Public Property bExport() As Boolean
        Get
            Return m_bExport
        End Get
        Set(ByVal Value As Boolean)
            m_bExport = Value
        End Set
    End Property

    ''' <summary>
    ''' True sends each exported file to the folder of its source drawing; False sends every export
    ''' to sExportedFileLocation.
    ''' </summary>
    Public Property bUseInitialFileLocationExport() As Boolean
        Get
            Return m_bUseInitialFileLocationExport
        End Get
        Set(ByVal Value As Boolean)
            m_bUseInitialFileLocationExport = Value
        End Set
    End Property

    Public Property bUseSizeSavedInDoc() As Boolean
        Get
            Return m_bUseSizeSavedInDoc
        End Get
        Set(ByVal Value As Boolean)
            m_bUseSizeSavedInDoc = Value
        End Set
    End Property

    Public Property bScaleToFit() As Boolean
        Get
            Return m_bScaleToFit
        End Get
        Set(ByVal Value As Boolean)
            m_bScaleToFit = Value
        End Set
    End Property

    Public Property sExportedFileLocation() As String
        Get
            Return m_sExportedFileLocation
        End Get
        Set(ByVal Value As String)
            m_sExportedFileLocation = Value
        End Set
    End Property

    Public Property sZipFileName() As String
        Get
            Return m_sZipFileName
        End Get
        Set(ByVal Value As String)
            m_sZipFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses in StartBatchZip between one archive per listed file and a single archive holding
    ''' all of them.
    ''' </summary>
    Public Property bZipFilesIndividually() As Boolean
        Get
            Return m_bZipFilesIndividually
        End Get
        Set(ByVal Value As Boolean)
            m_bZipFilesIndividually = Value
        End Set
    End Property

    Public Property sZipFileLocation() As String
        Get
            Return m_sZipFileLocation
        End Get
        Set(ByVal Value As String)
            m_sZipFileLocation = Value
        End Set
    End Property

#End Region

#Region " Batch Plot "

    ''' <summary>
    ''' Plots every listed drawing with the form's options, then runs the spooling report when the
    ''' spooler box is checked. Unlike the other jobs it neither adds nor resets the Status and Date
    ''' columns, so the table must already have them. On the two tabs that open nothing, the row's
    ''' existing Status decides whether it is skipped. Always returns True; per-row results are in
    ''' Status.
    ''' </summary>
    Public Function StartBatchPrint() As Boolean

        'Before starting the batch deletes the existing spliced files.
        clsPrint.DeleteSplicedFiles()
        ' Lets the form repaint after the spliced files are removed and before the loop starts.
        Application.DoEvents()

        ' Binds the grid to dtFiles, so each Status written below shows in the grid as soon as
        ' DoEvents runs.
        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            ' Stops before the next drawing once the exit button reads 'Exit'; the DoEvents calls
            ' in the loop let the form process input, so a change to that text made during the
            ' batch is seen here.
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            ' Scrolls so the current row is the last one visible: with 10 rows displayed and i =
            ' 12 the first shown row becomes 1 + 12 - 10 = 3, showing rows 3 to 12; while i is
            ' below the visible count the grid stays at row 0.
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                ' Reached only when the selected tab lists files on disk; a missing file or a
                ' failed open leaves one of the two texts that the check below treats as a skip
                ' marker.
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) = True Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                ' On the 'All Open Drawings' tab the row's path selects which open document, with
                ' its active layout, the inherited calls below act on.
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            'Set the PC3 file and plot style table.
            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then

                ' Only rows whose open did not fail get here; 'Active Drawing' rows are always
                ' processed because nothing sets a failure text for them in this pass.
                dtFiles.Rows(i)("Status") = "Settings..."
                Application.DoEvents()

                'Print the active document depending of the radio button (Sheet, active or model, or all layouts or sheets)
                For Each ctrPrintSheetOption As Windows.Forms.Control In m_cntrPrintSheetOptions
                    ' Each case ends with Exit For, so only the first checked radio button acts;
                    ' if none is checked, or its name matches no case, nothing is plotted but a
                    ' drawing opened here is still closed below.
                    If ctrPrintSheetOption.GetType Is GetType(Windows.Forms.RadioButton) AndAlso DirectCast(ctrPrintSheetOption, Windows.Forms.RadioButton).Checked Then
                        Select Case ctrPrintSheetOption.Name
                            ' Plots whichever space or layout is current after SetOrAddActiveDoc.
                            Case "Option21"
                                '1) Sheet, Active or Model tab.
                                SetOrAddActiveDoc()
                                SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                Exit For
                            Case "Option22"
                                '2) Model Space only.
                                SetOrAddActiveDoc()
                                ' ActiveSpace 1 is model space and 0 paper space in the AutoCAD
                                ' object model, so this case forces model space and the next two
                                ' force paper space.
                                SetActiveSpace(1)
                                SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                Exit For
                            Case "Option23"
                                '3) Active Sheet only.
                                SetOrAddActiveDoc()
                                SetActiveSpace(0)
                                SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                Exit For
                            Case "Option24"
                                '4) All layouts or sheets of the active document.
                                SetOrAddActiveDoc()
                                SetActiveSpace(0)
                                ' Each layout other than Model becomes active in turn and gets its
                                ' own plot and status update; upper-casing makes the Model test
                                ' ignore letter case. The row's Status ends with the result of the
                                ' last layout plotted.
                                For Each sLayoutName As String In GetLayoutNames
                                    If sLayoutName.ToUpper <> "MODEL" Then
                                        SetActiveLayoutByName = sLayoutName
                                        SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                    End If
                                Next

                                Exit For
                            Case "Option25"
                                '5) All layouts or sheets and the model tab of the active document.
                                SetOrAddActiveDoc()
                                ' Unlike the previous case the Model tab is plotted too, in
                                ' whatever order GetLayoutNames returns the layouts.
                                For Each sLayoutName As String In GetLayoutNames
                                    SetActiveLayoutByName = sLayoutName
                                    SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                Next

                                Exit For
                        End Select
                    End If
                Next

                ' Closed without saving, so the plot settings applied to the drawing are
                ' discarded; drawings that were already open before the batch are left open with
                ' those settings.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    'Close the active drawing without saving.
                    CloseActiveDocument(False, dtFiles.Rows(i)("Path and File Name").ToString)
                End If

            End If

            ' Written for every row, skipped or not; 'date' reaches the 'Date' column because
            ' DataTable column lookup falls back to a case-insensitive match.
            dtFiles.Rows(i)("date") = Now

        Next

        'Show spooling percentage if spooler is selected.
        If m_oForm1.chkUse_Spooler.Checked = True Then
            ' Runs once after all drawings, for everything spliced under this printer name during
            ' the loop.
            clsPrint.Spooling(m_sPrinterName)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Applies the plot settings to the current layout in a fixed order (rotation, device, paper,
    ''' plot style tables, plot area, scale, centering, offset) and then plots, writing progress
    ''' into the row. The device is set before the paper because paper names belong to the selected
    ''' device. A device or paper error goes into Status but is overwritten by the final printed or
    ''' failed text below.
    ''' </summary>
    Private Sub SetStatusAndPrint(ByVal drFile As DataRow, ByRef oForm1 As Form1)

        drFile("Status") = "Printing..."
        Application.DoEvents()

        'Select the orientation of the plot.
        SelectOrientation(oForm1)

        ' Stays False when no plot call runs, e.g. with zero copies on the spooler route, which
        ' then reports 'Printing failed.'.
        Dim bPrinted As Boolean

        'Set the paper size and the layout or name according to the options.
        Dim sResult As String = Set_PlotterName(m_sPrinterName)
        ' An empty string from Set_PlotterName means the device was accepted; any other text is
        ' its message, and the paper size is then not assigned.
        If sResult = "" Then
            Try
                ' With the size saved in the drawing, the layout keeps its own paper.
                If bUseSizeSavedInDoc = False Then Me.PaperSize = m_sPaperName
            Catch ex As Exception
                ' The full exception text, stack included, becomes the row's status until the
                ' final result replaces it; it is also written to the error log.
                drFile("Status") = ex.ToString
                clsLogToFile.WriteToErrorLog(clsLogToFile.Title.RunTime, ex.ToString, "")
            End Try
        Else
            drFile("Status") = sResult
        End If

        'Set the plot style table
        Dim sTest As String = SetPlotStyleTable(m_oForm1.lstCTB_PlotStyleTable.Text, m_oForm1.lstSTB_PlotStyleTable.Text)
        ' A non-empty return is a warning about the CTB/STB tables chosen on the form; it is shown
        ' in a notification box and plotting continues anyway.
        If sTest <> "" Then
            Dim oNotification As New clsGrowl_Notification
            oNotification.ShowMessageBox(typeOfNotification_enum.WARNING, sTest, Nothing, False, Nothing, "")
        End If

        'Set the plot area
        Me.PlotArea = iPlotArea

        'Scale the plot to fit the paper.
        Set_PlotScale(acScaleToFit)

        'Center the plot unless the plot area excludes it.
        If iPlotArea <> AcPlotType.acWindow AndAlso iPlotArea <> AcPlotType.acView Then
            ' For window and view plot areas the centering setting is left as it was; for every
            ' other area the checkbox value is applied whether checked or not.
            Me.CenterPlot = m_oForm1.chkCenterPlot.Checked
        End If

        'Plot Offset
        Me.PlotOrigin(m_oForm1.txtPlotOffset_X.Text, m_oForm1.txtPlotOffset_Y.Text)

        'Plot and wait for completion (synchronous).
        If m_oForm1.chkUse_Spooler.Checked Then
            ' Each copy is plotted to a file in the spool folder and spliced straight away; with 3
            ' copies the layout is plotted and spliced 3 times, and bPrinted reflects only the
            ' last plot.
            For intCount As Integer = 1 To iNumberCopies

                bPrinted = Me.PlotToFileActiveDoc(clsPrint.m_sSpoolPath, True, m_sPrinterName)

                If m_oForm1.chkUse_Spooler.Checked = True Then
                    clsPrint.SpliceFiles(m_sPrinterName)
                End If
            Next
        Else
            ' Without the spooler one plot goes straight to the device; iNumberCopies is not read
            ' on this route.
            bPrinted = Me.PlotActiveDoc
        End If


        'Report success/failure and modifies laststatus to so.
        If bPrinted = True Then
            ' DoEvents after each result lets the grid show the new status before the next layout
            ' or drawing starts.
            drFile("Status") = "Printed OK."
            Application.DoEvents()
        Else
            drFile("Status") = "Printing failed."
            Application.DoEvents()
        End If

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Sets plot rotation either from the layout's own shape, when auto-select is checked, or from
    ''' the two manual radio buttons.
    ''' </summary>
    Private Sub SelectOrientation(ByRef oForm1 As Form1)

        'Select the orientation of the plot.
        If oForm1.radAutoSelectOrientation.Checked Then
            'Check if paper is portrait, if true set it to plot portrait (0), else it's landscape so set it to 1 (landscape).
            If IsLayoutPortrait() = True Then
                'Plot portrait
                Me.PlotRotation = AcPlotRotation.ac0degrees
            Else
                'Plot landscape
                Me.PlotRotation = AcPlotRotation.ac90degrees
            End If
        Else
            ' If neither manual button is checked, the rotation left from the previous plot or the
            ' layout stays in effect.
            If oForm1.rad0Degrees.Checked = True Then
                'Plot portrait
                Me.PlotRotation = AcPlotRotation.ac0degrees
            ElseIf oForm1.rad90Degrees.Checked = True Then
                'Plot landscape
                Me.PlotRotation = AcPlotRotation.ac90degrees
            End If
        End If

    End Sub

#End Region

#Region " Batch Export "

    ''' <summary>
    ''' Exports each listed drawing to a file. The five 'DWG To' device names tested below go
    ''' through the inherited Export; any other device plots to file. Status and Date columns are
    ''' added when missing, and every row is reset to 'Pending.' first. Drawings opened here are
    ''' closed unsaved. Always returns True.
    ''' </summary>
    Public Function StartBatchExport() As Boolean

        Dim sExportPath As String
        Dim sError As String = ""

        '--> Insert a new column in the batch progress bar to show the progress of each drawing.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        ' Resetting every row first means a failure text from an earlier run cannot make a row
        ' skip in this one.
        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If
        '<--

        Application.DoEvents()

        ' Bound only after the columns exist, so the grid's generated columns include Status and
        ' Date.
        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)
        sError = ""

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) = True Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            'Set the PC3 file and plot style table.
            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then

                dtFiles.Rows(i)("Status") = "Settings..."
                Application.DoEvents()

                ' Either the drawing's own folder, taken from the row's path and passed through
                ' clsUtil's trailing-separator helper, or the one folder in sExportedFileLocation
                ' for all drawings.
                If bUseInitialFileLocationExport Then
                    'Create the path of the exported file.
                    sExportPath = clsUtil.Path_FixTrailingSeparator(IO.Path.GetDirectoryName(dtFiles.Rows(i)("Path and File Name").ToString), "")
                Else
                    sExportPath = sExportedFileLocation
                End If

                'Set page setup
                If Me.Set_PlotterName(m_sPrinterName) = "" Then
                    'Wish this code didn't have to go here.
                    Try
                        ' Export assigns the paper even when bUseSizeSavedInDoc is True; a failure
                        ' here is only logged and the export still runs.
                        Me.PaperSize = m_sPaperName
                    Catch ex As Exception
                        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.RunTime, ex.ToString, "")
                    End Try
                End If

                'Select the orientation of the plot.
                SelectOrientation(m_oForm1)

                'Plot Offset
                Me.PlotOrigin(m_oForm1.txtPlotOffset_X.Text, m_oForm1.txtPlotOffset_Y.Text)

                'Scale the plot to fit the paper.
                Me.Set_PlotScale(acScaleToFit)

                dtFiles.Rows(i)("Status") = "Exporting..."
                Application.DoEvents()

                ' These five device names use the Export call, which is given sError for its
                ' message; any other device name is plotted to a file in sExportPath, reporting
                ' success as a Boolean only.
                If m_sPrinterName = "DWG To BMP" Or m_sPrinterName = "DWG To DXF" Or m_sPrinterName = "DWG To EPS" Or m_sPrinterName = "DWG To SAT" Or m_sPrinterName = "DWG To WMF" Then
                    'Export the file.
                    If Export(sExportPath, m_sPrinterName, sError) Then
                        dtFiles.Rows(i)("Status") = "Exported OK."
                    Else
                        dtFiles.Rows(i)("Status") = "Error Exporting. " & sError
                    End If
                Else
                    'Plot and wait for completion (synchronous).
                    If Me.PlotToFileActiveDoc(sExportPath, True, m_sPrinterName) Then
                        dtFiles.Rows(i)("Status") = "Exported OK."
                    Else
                        dtFiles.Rows(i)("Status") = "Error Exporting."
                    End If
                End If

                Application.DoEvents()

                'Closing the active document without saving.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    ' Closed without saving, so settings applied for the export are not kept in
                    ' the drawing; drawings that were already open stay open.
                    CloseActiveDocument(False, dtFiles.Rows(i)("Path and File Name").ToString)
                End If

            End If

            dtFiles.Rows(i)("date") = Now

        Next

        ' Always True; per-row outcome is only in the Status column.
        Return True

    End Function

#End Region

#Region " Batch Zip "

    ''' <summary>
    ''' Zips the listed files, either one archive per file or one archive for all. Drawings are not
    ''' opened. A new zip object is created for each run, and for each file when zipped individually.
    ''' </summary>
    Public Function StartBatchZip() As Boolean

        Dim sZipFileLocationName As String = ""
        Dim sError As String = ""
        ' Starts as a one-slot array: the individual mode refills slot 0 for each file, and the
        ' single-archive mode grows it by one slot per row.
        Dim sGetFiles() As String = New String(0) {}

        ' A fresh instance per run; the individual mode replaces it again for each file below.
        m_cIonicZip = New clsIonicZip

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        ' Individual mode checks the exit button between files; single-archive mode collects every
        ' row with no such check.
        If bZipFilesIndividually = True Then
            'Start the for loop that it will process drawing by drawing.
            For i As Integer = 0 To dtFiles.Rows.Count - 1
                If m_oForm1.btnExit.Text = "Exit" Then
                    Exit For
                End If
                m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
                'Set file or zip file name or location path.
                sZipFileLocationName = sExportedFileLocation & IO.Path.GetFileNameWithoutExtension(dtFiles.Rows(i)("Path and File Name").ToString)
                'Update the status column.
                dtFiles.Rows(i)("Status") = "Zipping..."
                Application.DoEvents()
                'Select the file to be zipped.
                sGetFiles(0) = dtFiles.Rows(i)("Path and File Name").ToString
                'Set file name and location path.
                Me.sZipFileName = System.IO.Path.ChangeExtension(sGetFiles(0), "zip")
                'Delete the path from the variable.
                Me.sZipFileName = System.IO.Path.GetFileName(Me.sZipFileName)
                'Zip the file.
                m_cIonicZip = New clsIonicZip
                ' For a row ending in 'plan.dwg', ChangeExtension gives '...plan.zip' and
                ' GetFileName keeps 'plan.zip', which is appended to sZipFileLocation; DoZip
                ' returns an empty string on success, otherwise its error text becomes the status.
                sError = m_cIonicZip.DoZip(sGetFiles, Me.sZipFileLocation & Me.sZipFileName)
                If sError = "" Then
                    dtFiles.Rows(i)("Status") = "Zipped OK."
                Else
                    dtFiles.Rows(i)("Status") = sError
                End If
                Application.DoEvents()
                dtFiles.Rows(i)("date") = Now
            Next
        Else
            ' Each row fills the current last slot and then the array grows by one; with 3 rows
            ' the array ends with 4 slots, the last one empty.
            For i As Integer = 0 To dtFiles.Rows.Count - 1
                'Set the datatable with the path and file name of the drawings to be zipped.
                sGetFiles(UBound(sGetFiles)) = dtFiles.Rows(i)("Path and File Name").ToString
                ' Preserve keeps the paths already stored while adding the next empty slot.
                ReDim Preserve sGetFiles(UBound(sGetFiles) + 1)
                dtFiles.Rows(i)("Status") = "Zipping..."
            Next
            ' Drops the trailing empty slot; with no rows the upper bound becomes -1, giving an
            ' empty array.
            ReDim Preserve sGetFiles(UBound(sGetFiles) - 1)
            ' One archive named sZipFileName plus '.zip' in sZipFileLocation; its single result,
            ' success or error text, is copied to every row.
            sError = m_cIonicZip.DoZip(sGetFiles, Me.sZipFileLocation & Me.sZipFileName & ".zip")
            If sError = "" Then
                For i As Integer = 0 To dtFiles.Rows.Count - 1
                    dtFiles.Rows(i)("Status") = "Zipped OK."
                Next
            Else
                For i As Integer = 0 To dtFiles.Rows.Count - 1
                    dtFiles.Rows(i)("Status") = sError
                Next
            End If
        End If

        ' Always True; outcomes are in the Status column.
        Return True

    End Function

#End Region

#Region " Batch Get All the System Variables Values "

    ''' <summary>
    ''' Reads the variable list from the given path with '.xml' appended and, for each drawing, lets
    ''' Get_All_Variables add result rows to a schema copy of dtFiles that the grid shows. Open
    ''' failures also get a row in that copy so they appear among the results. Drawings opened here
    ''' are not closed by this method. Always returns True.
    ''' </summary>
    Public Function StartBatch_System_Variables(ByVal sSystem_Variables_xml_Path As String) As Boolean

        Dim dtSystem_Variables_List As New DataTable
        Dim dsSystem_Variables_List As New DataSet

        ' DataSet.ReadXml throws when the file does not exist; the caller passes the path without
        ' its extension.
        dsSystem_Variables_List.ReadXml(sSystem_Variables_xml_Path & ".xml")
        ' Tables("Data") returns Nothing when the XML holds no table of that name, and that
        ' Nothing is what Get_All_Variables then receives.
        dtSystem_Variables_List = dsSystem_Variables_List.Tables("Data")

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        ' Result columns for the variable name and up to three values; each is added only when
        ' missing, so the job can be rerun on the same table.
        If Not dtFiles.Columns.Contains("Variable Name") = True Then
            dtFiles.Columns.Add("Variable Name", GetType(System.String))
        End If

        If Not dtFiles.Columns.Contains("Value 1") = True Then
            dtFiles.Columns.Add("Value 1", GetType(System.String))
        End If

        If Not dtFiles.Columns.Contains("Value 2") = True Then
            dtFiles.Columns.Add("Value 2", GetType(System.String))
        End If

        If Not dtFiles.Columns.Contains("Value 3") = True Then
            dtFiles.Columns.Add("Value 3", GetType(System.String))
        End If

        ' Clone copies every column, including those just added, but no rows; results accumulate
        ' here while dtFiles keeps only statuses.
        Dim dtTemp As DataTable = dtFiles.Clone

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        ' Rebinds the grid to the result table after SetUserDGV1_BatchResults set it up on
        ' dtFiles, so from here on the grid shows result rows, not the per-drawing statuses.
        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtTemp

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."

                        ' Create a new row. 
                        Dim drRow = dtTemp.Rows.Add()

                        ' Gives the failed drawing a visible row in the results, since no reader
                        ' call runs for it.
                        drRow("Path and File Name") = dtFiles.Rows(i)("Path and File Name").ToString
                        drRow("Status") = "Cannot open file."
                        drRow("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            ' Only rows whose open did not fail are read; the row's own path tells
            ' Get_All_Variables which drawing the result rows belong to.
            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                If Get_All_Variables(dtFiles.Rows(i)("Path and File Name").ToString, dtSystem_Variables_List, dtTemp) = True Then
                    dtFiles.Rows(i)("Status") = "Read OK."
                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                Application.DoEvents()
            End If

            Application.DoEvents()

        Next

        ' Sizes every column to its contents once all result rows are in.
        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next


        Return True

    End Function

#End Region

#Region " Batch Purge and Audit "

    ''' <summary>
    ''' Runs up to three cleanup steps per drawing, a purge, an audit that repairs errors, and a
    ''' second purge, each chosen by a form checkbox. Each step runs only while the previous one
    ''' returned an empty string. Drawings opened here are saved on close, so the changes persist;
    ''' drawings that were already open are changed but not saved. Always returns True.
    ''' </summary>
    Public Function StartBatch_Purge_And_Audit() As Boolean

        Dim sResult As String
        sResult = ""

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                        ' Dated at once because the processing block below, which writes the date
                        ' for the other rows, is skipped for this row.
                        dtFiles.Rows(i)("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i)("Status") = "Processing..."
                Application.DoEvents()

                ' Each drawing starts clear of the last one's result.
                sResult = ""
                If m_oForm1.chkPurgeAll.Checked Then
                    '2.5) Purge all to eliminate reactors.
                    sResult = PurgeAll()
                End If
                ' Steps are chained on empty results: a purge error skips the audit and the second
                ' purge, and the row shows 'Error!' without the returned text.
                If sResult = "" Then
                    If m_oForm1.chkAuditAndFixErrors.Checked Then
                        '3) Audit and Fix errors.
                        sResult = AuditInfo(True)
                    End If
                End If
                If sResult = "" Then
                    If m_oForm1.chkPurgeAllAgain.Checked Then
                        '6) Purge all again to eliminate errors.
                        sResult = PurgeAll()
                    End If
                End If
                ' With no box checked every step is skipped, sResult stays empty and the row reads
                ' 'Processed OK.'.
                If sResult = "" Then
                    dtFiles.Rows(i)("Status") = "Processed OK."
                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                'Close and save the document.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    ' Saves while closing; a non-empty return replaces the row's status with the
                    ' close message, overriding 'Processed OK.' or 'Error!'.
                    Dim sClose As String = CloseActiveDocument(True, dtFiles.Rows(i)("Path and File Name").ToString)
                    If sClose <> "" Then
                        dtFiles.Rows(i)("Status") = sClose
                    End If
                End If

                dtFiles.Rows(i)("Date") = Now()
                Application.DoEvents()
            End If

            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch List Block Definitions "

    ''' <summary>
    ''' Adds the block definition columns, plus entity property columns when the entities-inside
    ''' option is checked, then lets List_Block_Definitions fill a schema copy per drawing. The
    ''' checkboxes themselves, not their Checked values, are passed on. Drawings opened here are not
    ''' closed by this method. Always returns True.
    ''' </summary>
    Public Function StartBatch_List_Block_Definitions() As Boolean

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        dtFiles.Columns.Add("Block definition name", GetType(String))
        dtFiles.Columns.Add("New block definition name", GetType(String))
        dtFiles.Columns.Add("Number of entities in block", GetType(String))
        dtFiles.Columns.Add("Is XRef", GetType(String))
        dtFiles.Columns.Add("Is Layout", GetType(String))
        dtFiles.Columns.Add("Units", GetType(String))
        dtFiles.Columns.Add("Explodable", GetType(String))

        ' Adds eleven more result columns, so the copy made below includes them only when this box
        ' is checked before the job starts.
        If m_oForm1.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Checked Then
            dtFiles.Columns.Add("Nested block name", GetType(String))
            dtFiles.Columns.Add("Object name", GetType(String))
            dtFiles.Columns.Add("Color", GetType(String))
            dtFiles.Columns.Add("Layer", GetType(String))
            dtFiles.Columns.Add("Line type", GetType(String))
            dtFiles.Columns.Add("Linetype scale", GetType(String))
            dtFiles.Columns.Add("Line weight", GetType(String))
            dtFiles.Columns.Add("Plot style name", GetType(String))
            dtFiles.Columns.Add("Hidden", GetType(String))
            dtFiles.Columns.Add("Insert units", GetType(String))
            dtFiles.Columns.Add("Insert units factor", GetType(String))
        End If

        ' Schema-only copy that List_Block_Definitions fills with one row per result; dtFiles
        ' itself keeps one row per drawing.
        Dim dtTemp As DataTable = dtFiles.Clone

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtTemp

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."

                        ' Create a new row. 
                        Dim drRow = dtTemp.Rows.Add()

                        drRow("Path and File Name") = dtFiles.Rows(i)("Path and File Name").ToString
                        drRow("Status") = "Cannot open file."
                        drRow("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            ' Here the test is positive: only rows still 'Pending.' (tabs that open nothing) or
            ' 'Opening...' (open succeeded) are read, which excludes both failure texts.
            If CStr(dtFiles.Rows(i)("Status")) = "Pending." Or CStr(dtFiles.Rows(i)("Status")) = "Opening..." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                ' An empty return marks success; any returned text is reduced to 'Error!' in the
                ' status.
                If List_Block_Definitions(dtTemp, m_oForm1.chkListBlockDefinitions_IncludeXref, m_oForm1.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks, m_oForm1.chkListBlockDefinitions_DetectEmptyBlockDefinition) = "" Then
                    dtFiles.Rows(i)("Status") = "Read OK."
                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                dtFiles.Rows(i)("Date") = Now()
            End If

            ' Read rows get the date twice, skipped rows once; both writes land in the same 'Date'
            ' column.
            dtFiles.Rows(i)("date") = Now

            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch Rename Block Definitions "

    ''' <summary>
    ''' Reads old and new names from two worksheet columns through Excel, then calls
    ''' Rename_Block_Definitions in each drawing and saves the drawings it opened. If ConnectToExcel
    ''' does not return 1 the job shows a message and returns False. By then the columns have
    ''' already been added and the grid rebound.
    ''' </summary>
    Public Function StartBatch_Rename_Block_Definitions() As Boolean

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        dtFiles.Columns.Add("Old block definition name", GetType(String))
        dtFiles.Columns.Add("New block definition name", GetType(String))

        Dim dtTemp As DataTable = dtFiles.Clone

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtTemp

        ' Filled from the worksheet; Rename_Block_Definitions receives both tables together with
        ' the result table and the grid.
        Dim dtOldNames As New DataTable
        Dim dtNewNames As New DataTable

        ' The four True arguments are passed as given; only a return of exactly 1 lets the job
        ' continue.
        If m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Return False
        End If

        ' Workbook and sheet are taken from the form's text boxes and must name ones Excel can
        ' reach through the connection just made.
        m_cExcel.MyWorkBook = m_oForm1.txtRenameBlockDefinitions_ExcelFile.Text
        m_cExcel.MySheet = m_oForm1.txtRenameBlockDefinitions_Sheet.Text
        ' The column letters or names typed on the form choose which worksheet columns fill the
        ' old and new name tables.
        m_cExcel.ReadColumn(m_oForm1.txtRenameBlockDefinitions_OldNameColumn.Text, dtOldNames, 0, 0)
        m_cExcel.ReadColumn(m_oForm1.txtRenameBlockDefinitions_NewNameColumn.Text, dtNewNames, 0, 0)

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            ' Only rows that are still 'Pending.' or were opened successfully are processed.
            If CStr(dtFiles.Rows(i)("Status")) = "Pending." Or CStr(dtFiles.Rows(i)("Status")) = "Opening..." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                ' An empty return marks success as 'Read OK.', even though this job changes the
                ' drawing; any other text becomes 'Error!'.
                If Rename_Block_Definitions(dtTemp, dtOldNames, dtNewNames, m_oForm1.UserDGV1_BatchResults.DataGridView1) = "" Then
                    dtFiles.Rows(i)("Status") = "Read OK."
                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                'Close and save the document.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    ' Saves while closing so the renames persist; a non-empty return replaces the
                    ' status with the close message.
                    Dim sClose As String = CloseActiveDocument(True, dtFiles.Rows(i)("Path and File Name").ToString)
                    If sClose <> "" Then
                        dtFiles.Rows(i)("Status") = sClose
                    End If
                End If
            End If

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch List Block References "

    ''' <summary>
    ''' Adds the block reference result columns, then lets List_Block_References fill a schema copy
    ''' of dtFiles per drawing; open failures get their own row there. Drawings opened here are not
    ''' closed by this method. Always returns True.
    ''' </summary>
    Public Function StartBatch_List_Block_References() As Boolean

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        dtFiles.Columns.Add("Block reference name", GetType(String))
        dtFiles.Columns.Add("Effective name", GetType(String))
        dtFiles.Columns.Add("Model or Paper Space", GetType(String))
        dtFiles.Columns.Add("Layer", GetType(String))
        dtFiles.Columns.Add("Line type", GetType(String))
        dtFiles.Columns.Add("Line type scale", GetType(String))
        dtFiles.Columns.Add("Line weight", GetType(String))
        dtFiles.Columns.Add("Object name", GetType(String))
        dtFiles.Columns.Add("Plot style name", GetType(String))
        dtFiles.Columns.Add("Visible", GetType(String))
        dtFiles.Columns.Add("Insert units", GetType(String))
        dtFiles.Columns.Add("Ins units factor", GetType(String))
        dtFiles.Columns.Add("Rotation", GetType(String))
        dtFiles.Columns.Add("X Effective scale factor", GetType(String))
        dtFiles.Columns.Add("X Scale factor", GetType(String))
        dtFiles.Columns.Add("Y Effective scale factor", GetType(String))
        dtFiles.Columns.Add("Y Scale factor", GetType(String))
        dtFiles.Columns.Add("Z Effective scale factor", GetType(String))
        dtFiles.Columns.Add("Z Scale factor", GetType(String))
        dtFiles.Columns.Add("Dynamic property name", GetType(String))
        dtFiles.Columns.Add("Dynamic property value", GetType(String))
        dtFiles.Columns.Add("Attribute tag", GetType(String))
        dtFiles.Columns.Add("Attribute text", GetType(String))
        dtFiles.Columns.Add("Constant attribute tag", GetType(String))
        dtFiles.Columns.Add("Constant attribute text", GetType(String))
        dtFiles.Columns.Add("X min WCS coordinate", GetType(String))
        dtFiles.Columns.Add("Y min WCS coordinate", GetType(String))
        dtFiles.Columns.Add("Z min WCS coordinate", GetType(String))
        dtFiles.Columns.Add("X max WCS coordinate", GetType(String))
        dtFiles.Columns.Add("Y max WCS coordinate", GetType(String))
        dtFiles.Columns.Add("Z max WCS coordinate", GetType(String))
        dtFiles.Columns.Add("X center block WCS coordinate", GetType(String))
        dtFiles.Columns.Add("Y center block WCS coordinate", GetType(String))
        dtFiles.Columns.Add("Z center block WCS coordinate", GetType(String))

        ' Schema-only copy holding one row per reference found; it includes every column added
        ' just above.
        Dim dtTemp As DataTable = dtFiles.Clone

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtTemp

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."

                        ' Create a new row. 
                        Dim drRow = dtTemp.Rows.Add()

                        drRow("Path and File Name") = dtFiles.Rows(i)("Path and File Name").ToString
                        drRow("Status") = "Cannot open file."
                        drRow("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) = "Pending." Or CStr(dtFiles.Rows(i)("Status")) = "Opening..." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                ' The attribute and empty-reference checkboxes are passed as controls; an empty
                ' return is success.
                If List_Block_References(dtTemp, m_oForm1.chkListBlockReferences_ListAttributes, m_oForm1.chkListBlockReferences_DetectEmptyBlockReferences) = "" Then
                    dtFiles.Rows(i)("Status") = "Read OK."

                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                dtFiles.Rows(i)("Date") = Now()
            End If

            dtFiles.Rows(i)("date") = Now

            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch Replace Blocks "

    ''' <summary>
    ''' Adds a few block reference columns and, per drawing, calls Replace_Blocks with the source
    ''' drawing and the options from the form, then saves the drawings it opened. An empty return
    ''' marks 'Read OK.', any other text 'Error!'. Always returns True.
    ''' </summary>
    Public Function StartBatch_Replace_Blocks() As Boolean

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        dtFiles.Columns.Add("Block reference name", GetType(String))
        dtFiles.Columns.Add("Effective name", GetType(String))
        dtFiles.Columns.Add("Model or Paper Space", GetType(String))
        dtFiles.Columns.Add("Layer", GetType(String))

        ' Schema-only copy that Replace_Blocks receives as its result table.
        Dim dtTemp As DataTable = dtFiles.Clone

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtTemp

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."

                        ' Create a new row. 
                        Dim drRow = dtTemp.Rows.Add()

                        drRow("Path and File Name") = dtFiles.Rows(i)("Path and File Name").ToString
                        drRow("Status") = "Cannot open file."
                        drRow("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) = "Pending." Or CStr(dtFiles.Rows(i)("Status")) = "Opening..." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                GetObjectLayoutName()

                ' Checkboxes and the radio button are passed as controls; the source drawing path
                ' and the suffix are passed as text from the form.
                If Replace_Blocks(dtTemp, m_oForm1.txtReplaceBlocks_SourceDrawing.Text, m_oForm1.chkReplaceBlocks_ModelSpace, m_oForm1.chkReplaceBlocks_AllPaperSpaces, _
                                                                    m_oForm1.radReplaceBlocks_PreserveExistingAttValues, m_oForm1.chkReplaceBlocks_DeleteMatchedReferences, m_oForm1.chkReplaceBlocks_DeleteMatchedDefinitions, _
                                                                    m_oForm1.chkReplaceBlocks_PreserveDynamicPropValues, m_oForm1.txtReplaceBlocks_Suffix.Text) = "" Then

                    dtFiles.Rows(i)("Status") = "Read OK."

                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                'Close and save the document.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    ' Saves while closing so the replacements persist; a non-empty return replaces
                    ' the status with the close message.
                    Dim sClose As String = CloseActiveDocument(True, dtFiles.Rows(i)("Path and File Name").ToString)
                    If sClose <> "" Then
                        dtFiles.Rows(i)("Status") = sClose
                    End If
                End If

                dtFiles.Rows(i)("Date") = Now()
            End If

            dtFiles.Rows(i)("date") = Now

            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch Arrange Block References "

    ''' <summary>
    ''' For each drawing, calls Arrange_Blocks_Alphabetical_Order and reports how many blocks it
    ''' found, saving drawings it opened. Unlike most jobs the date is written for every row,
    ''' processed or skipped. Always returns True.
    ''' </summary>
    Public Function StartBatch_Arrange_Blocks() As Boolean

        Dim iCount As Integer = 0

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                ' Reset for each drawing so the count shown belongs to that drawing alone; the
                ' call sets it, e.g. 12 gives '12 blocks found.'.
                iCount = 0

                ' The exit button's current text is handed to the arranging call as a plain
                ' string.
                If Arrange_Blocks_Alphabetical_Order(iCount, m_oForm1.btnExit.Text) = "" Then
                    dtFiles.Rows(i)("Status") = iCount.ToString & " blocks found."
                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                'Close and save the document.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    ' Saves while closing so the new arrangement persists; a non-empty return
                    ' replaces the block count text with the close message.
                    Dim sClose As String = CloseActiveDocument(True, dtFiles.Rows(i)("Path and File Name").ToString)
                    If sClose <> "" Then
                        dtFiles.Rows(i)("Status") = sClose
                    End If
                End If
            End If

            dtFiles.Rows(i)("Date") = Now()
            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch Insert all Blocks "

    ''' <summary>
    ''' For each drawing, calls Insert_All_Blocks with the spacing, text height and option controls
    ''' from the form, then saves drawings it opened. Only errors change the status. Always returns
    ''' True.
    ''' </summary>
    Public Function StartBatch_Insert_All_Blocks() As Boolean

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                        dtFiles.Rows(i)("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i)("Status") = "Processing..."
                Application.DoEvents()

                ' Receives dtFiles itself rather than a copy; offsets and heights go as the raw
                ' text typed on the form.
                Dim sResult As String = Insert_All_Blocks(dtFiles, m_oForm1.txtInsertAllBlocks_OffsetBetweenBlocks.Text, m_oForm1.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Text, m_oForm1.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Text, m_oForm1.chkInsertAllBlocks_SkipStarBlocks, m_oForm1.chkInsertAllBlocks_InsertTextWithBlockNames, m_oForm1.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates, m_oForm1.chkInsertAllBlocks_InsertDynStatesNames, m_oForm1.txtInsertAllBlocks_Height_BlockName.Text, m_oForm1.txtInsertAllBlocks_Height_BlockState.Text)

                ' On success the status is left at 'Processing...' unless closing reports a
                ' message; only a non-empty return writes 'Error!'.
                If sResult <> "" Then
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                'Close and save the document.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    Dim sClose As String = CloseActiveDocument(True, dtFiles.Rows(i)("Path and File Name").ToString)
                    If sClose <> "" Then
                        dtFiles.Rows(i)("Status") = sClose
                    End If
                End If

                dtFiles.Rows(i)("Date") = Now()
                Application.DoEvents()
            End If

            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch List Xdata "

    ''' <summary>
    ''' Adds object and data columns and lets List_XData fill a schema copy of dtFiles per drawing
    ''' with the extended data it finds. Open failures get their own result row. Drawings opened
    ''' here are not closed by this method. Always returns True.
    ''' </summary>
    Public Function StartBatch_List_XData() As Boolean

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        dtFiles.Columns.Add("Object Name", GetType(String))
        dtFiles.Columns.Add("Object ID", GetType(String))
        dtFiles.Columns.Add("Data Type", GetType(String))
        dtFiles.Columns.Add("Data Value", GetType(String))

        Dim dtTemp As DataTable = dtFiles.Clone

        Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtTemp

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."

                        ' Create a new row. 
                        Dim drRow = dtTemp.Rows.Add()

                        drRow("Path and File Name") = dtFiles.Rows(i)("Path and File Name").ToString
                        drRow("Status") = "Cannot open file."
                        drRow("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) = "Pending." Or CStr(dtFiles.Rows(i)("Status")) = "Opening..." Then
                dtFiles.Rows(i)("Status") = "Reading..."
                Application.DoEvents()

                ' The application name typed on the form is passed to List_XData with the result
                ' table.
                Dim sResult As String = List_XData(dtTemp, m_oForm1.txtListXData_ApplicationName.Text)

                If sResult = "" Then
                    dtFiles.Rows(i)("Status") = "Read OK."
                Else
                    dtFiles.Rows(i)("Status") = "Error!"
                End If

                dtFiles.Rows(i)("Date") = Now()
            End If

            dtFiles.Rows(i)("date") = Now

            Application.DoEvents()

        Next

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch Import Page Setup "

    ''' <summary>
    ''' Copies page setups from the drawing active when the job starts into every other listed
    ''' drawing, using the setups chosen in DGV_ImportPageSetup. The source row is marked 'Source
    ''' file.' and left untouched. Target drawings opened here are saved on close. When the loop
    ''' ends the source is made active again.
    ''' </summary>
    Public Function StartBatch_Import_Page_Setup(ByVal DGV_ImportPageSetup As System.Windows.Forms.DataGridView) As Boolean

        Dim sResult As String = ""

        'Insert a new column in the batch.
        If Not dtFiles.Columns.Contains("Status") = True Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        For Each drFile As DataRow In dtFiles.Rows
            drFile("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") = True Then
            dtFiles.Columns.Add("Date", GetType(Date))
        End If

        Application.DoEvents()

        ' Captured before the loop, since each open changes which drawing is active.
        Dim sSource As String = Get_ActiveDrawing_FullPath()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1)

        For i As Integer = 0 To dtFiles.Rows.Count - 1
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))
            'Open drawing.
            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(dtFiles.Rows(i)("Path and File Name").ToString) Then
                    dtFiles.Rows(i)("Status") = "Opening..."
                    Application.DoEvents()
                    If OpenDWG(dtFiles.Rows(i)("Path and File Name").ToString, False) = False Then
                        dtFiles.Rows(i)("Status") = "Cannot open file."
                        dtFiles.Rows(i)("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i)("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i)("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i)("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i)("Status") = "Processing..."
                Application.DoEvents()

                ' Exact string comparison: a listed path that differs from the source only in
                ' letter case or form is treated as a target.
                If sSource <> dtFiles.Rows(i)("Path and File Name").ToString Then
                    sResult = Import_Page_Setup(sSource, DGV_ImportPageSetup)

                    If sResult = "" Then
                        dtFiles.Rows(i)("Status") = "Processed OK."
                    Else
                        ' The message from Import_Page_Setup is shown as-is rather than reduced to
                        ' 'Error!'.
                        dtFiles.Rows(i)("Status") = sResult
                    End If

                    'Close and save the document.
                    If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                        ' Saves while closing so the imported setups persist; a non-empty return
                        ' replaces the status with the close message.
                        Dim sClose As String = CloseActiveDocument(True, dtFiles.Rows(i)("Path and File Name").ToString)
                        If sClose <> "" Then
                            dtFiles.Rows(i)("Status") = sClose
                        End If
                    End If
                Else
                    dtFiles.Rows(i)("Status") = "Source file."
                End If

                dtFiles.Rows(i)("Date") = Now()
                Application.DoEvents()
            End If

            Application.DoEvents()

        Next

        ' Makes the source drawing active again after the loop.
        SetMyDocumentAndActiveLayout = sSource

        For intCount As Integer = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(intCount).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Other Functions "

    Public Sub SetUserDGV1_BatchResults(ByRef dgv As System.Windows.Forms.DataGridView)

        dgv.DataSource = dtFiles
        ' Keeps the blank new-row line out of the grid, so every grid row is a table row.
        dgv.AllowUserToAddRows = False

        dgv.AutoGenerateColumns = True

        dgv.BackgroundColor = System.Drawing.Color.White
        dgv.Columns(0).Width = 300
        dgv.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgv.Columns(1).Width = 95
        dgv.Columns(2).Width = 120

    End Sub

#End Region

End Class
