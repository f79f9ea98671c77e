' Sets up plotting for the AutoCAD document in oActiveDoc and produces its output, mostly by
' reading and writing properties of its active layout. The device, paper units, media, area,
' scale, rotation, origin and plot style are all held on that layout, so they must be set before
' PlotActiveDoc, PlotToFileActiveDoc or PlotToOtherFormatActiveDoc, which plot whatever the layout
' holds. Export writes formats such as BMP or DXF from selection sets instead. Calls that can meet
' a busy AutoCAD are retried with pauses. Failures come back as strings or False, as log entries,
' or as message boxes that ask the user to free AutoCAD.
Imports Base.clsLogToFile
Imports Base.clsLogToFile.Title
Imports Base.clsUtil
Public Class clsAcadPlotLateBind
    Inherits clsAcadLateBind

    ''' <summary>
    ''' Paper units that GetMediaSizes and PaperSize's getter apply to the layout right after each
    ''' device refresh, so callers set it before reading media names.
    ''' </summary>
    Public iPlotPaperUnits As Short
    ''' <summary>
    ''' Integer codes named by drawing-to-paper ratio, for use as a layout standard scale.
    ''' </summary>
    Private Const ac1_1 As Integer = 16
    Private Const ac1_10 As Integer = 20
    Private Const ac1_100 As Integer = 26
    Private Const ac1_128in_1ft As Integer = 1
    Private Const ac1_16 As Integer = 21
    Private Const ac1_16in_1ft As Integer = 4
    Private Const ac1_2 As Integer = 17
    Private Const ac1_20 As Integer = 22
    Private Const ac1_2in_1ft As Integer = 10
    Private Const ac1_30 As Integer = 23
    Private Const ac1_32in_1ft As Integer = 3
    Private Const ac1_4 As Integer = 18
    Private Const ac1_40 As Integer = 24
    Private Const ac1_4in_1ft As Integer = 8
    Private Const ac1_50 As Integer = 25
    Private Const ac1_64in_1ft As Integer = 2
    Private Const ac1_8 As Integer = 19
    Private Const ac1_8in_1ft As Integer = 6
    Private Const ac10_1 As Integer = 30
    Private Const ac100_1 As Integer = 31
    Private Const ac1ft_1ft As Integer = 15
    Private Const ac1in_1ft As Integer = 12
    Private Const ac2_1 As Integer = 27
    Private Const ac3_16in_1ft As Integer = 7
    Private Const ac3_32in_1ft As Integer = 5
    Private Const ac3_4in_1ft As Integer = 11
    Private Const ac3_8in_1ft As Integer = 9
    Private Const ac3in_1ft As Integer = 13
    Private Const ac4_1 As Integer = 28
    Private Const ac6in_1ft As Integer = 14
    Private Const ac8_1 As Integer = 29
    ''' <summary>
    ''' Public so callers can pass it to Set_PlotScale to request scale-to-fit.
    ''' </summary>
    Public Const acScaleToFit As Integer = 0
    ''' <summary>
    ''' Quarter-turn codes in the range used by PlotRotation.
    ''' </summary>
    Private Const ac0degrees As Integer = 0
    Private Const ac90degrees As Integer = 1
    Private Const ac180degrees As Integer = 2
    Private Const ac270degrees As Integer = 3
    ''' <summary>
    ''' Paper unit codes in the range used by PlotPaperUnits and iPlotPaperUnits.
    ''' </summary>
    Private Const acInches As Integer = 0
    Private Const acMillimeters As Integer = 1
    Private Const acPixels As Integer = 2

    ''' <summary>
    ''' Stores nothing from the form, so the base class's parameterless constructor runs implicitly
    ''' and is the only setup.
    ''' </summary>
    Public Sub New(ByRef oForm1 As Form1)

    End Sub

    Public Property PlotRotation() As Integer
        Get
            Return oActiveDoc.ActiveLayout.PlotRotation
        End Get
        Set(ByVal iPlotRotation As Integer)
            Dim i As Integer
            ' Up to 10 attempts. After Exit For, i holds the attempt that succeeded. If every
            ' attempt failed, i is 11, which is also logged.
            For i = 1 To 10
                ' A failure here is treated as AutoCAD being busy; the one-second pause keeps the
                ' UI responsive before the next attempt.
                Try
                    oActiveDoc.ActiveLayout.PlotRotation = iPlotRotation
                    Exit For
                Catch ex As Exception
                    ResponsiveSleep(1000)
                End Try
            Next
            ' Anything above 1 means at least one attempt failed, so a recovered retry is also
            ' logged, not only a final failure.
            If i > 1 Then
                WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 06 GetDrawingExtentsDimention, Atempts: " & i.ToString, "")
            End If
        End Set
    End Property

    Public ReadOnly Property Get_PlotScale() As Integer
        Get
            Return oActiveDoc.ActiveLayout.StandardScale
        End Get
    End Property

    ''' <summary>
    ''' Returns "" on success or the exception text on failure.
    ''' </summary>
    Public Function Set_PlotScale(ByVal Value As Integer) As String
        Set_PlotScale = ""
        Try
            With oActiveDoc.ActiveLayout
                ' Switched on first so the value below is applied as a standard scale and not left
                ' as a custom one.
                .UseStandardScale = True
                .StandardScale = Value
            End With
        Catch ex As Exception
            Set_PlotScale = ex.ToString
            WriteToErrorLog(Title.Common_Error, "Set_PlotScale: " & ex.ToString, "")
        End Try
    End Function

    Public Property PlotArea() As Integer
        Get
            ' Returns the raw plot type, which can differ from what was last given to the setter
            ' because of the substitutions it makes.
            Return oActiveDoc.ActiveLayout.PlotType
        End Get
        Set(ByVal Value As Integer)
            ' Limits and Layout are each swapped for the other according to GetActiveSpace, so the
            ' requested area is always set as the one that matches that space.
            If Value = AcPlotType.acLimits And GetActiveSpace() = 0 Then
                Value = AcPlotType.acLayout
            ElseIf Value = AcPlotType.acLayout And GetActiveSpace() = 1 Then
                Value = AcPlotType.acLimits
            ElseIf Value = AcPlotType.acWindow Then
                Dim oVariantLowerLeft As Object = Nothing
                Dim oVariantUpperRight As Object = Nothing
                ' Both corners are filled through the ByRef arguments and indexed as coordinate
                ' arrays, X at 0 and Y at 1.
                oActiveDoc.ActiveLayout.GetWindowToPlot(oVariantLowerLeft, oVariantUpperRight)
                ' A window whose two corners are equal has no area, so Display is plotted instead.
                If oVariantLowerLeft(0) = oVariantUpperRight(0) And oVariantLowerLeft(1) = oVariantUpperRight(1) Then
                    Value = AcPlotType.acDisplay
                End If

            End If
            oActiveDoc.ActiveLayout.PlotType() = Value
        End Set
    End Property

    ''' <summary>
    ''' Marked Default, so the class instance can be indexed by a canonical media name to get its
    ''' localized name. It reads through the model space layout, not the active layout.
    ''' </summary>
    Default Public ReadOnly Property GetLocaleMediaName(ByVal sMediaSize As String) As String
        Get
            Return oActiveDoc.ModelSpace.Layout.GetLocaleMediaName(sMediaSize)
        End Get


    End Property

    Public ReadOnly Property GetPlotDevices() As Object()
        Get
            GetPlotDevices = Nothing
            Try
                ' The document check runs twice, with a blocking warning between, so the user can
                ' clear a pending AutoCAD prompt before giving up.
                If SetOrAddActiveDoc() = False Then
                    MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plot Devices)", "Attention! Error 11", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 11 GetPlotDevices", "")
                    If SetOrAddActiveDoc() = False Then
                        GetPlotDevices = Nothing
                        Exit Property
                    End If
                End If
            Catch ex As Exception
                ' Any exception during the document check returns Nothing without a message or log
                ' entry.
                Exit Property
            End Try

            With oActiveDoc.ActiveLayout
                Dim i As Integer
                ' Device info is refreshed on each attempt so the names reflect the current
                ' configuration.
                For i = 1 To 10
                    Try
                        .RefreshPlotDeviceInfo()
                        GetPlotDevices = .GetPlotDeviceNames
                        ' Leaving here on success skips the log below, so that log is written only
                        ' after all 10 attempts fail, when i is 11.
                        Exit Property
                    Catch ex As Exception
                        ResponsiveSleep(1000)
                    End Try
                Next
                If i > 1 Then
                    WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 06 GetDrawingExtentsDimention, Atempts: " & i.ToString, "")
                End If
            End With
            ' Reached only when every attempt failed.
            GetPlotDevices = Nothing
        End Get
    End Property

    Public ReadOnly Property GetPlotDevicesOLD() As Object()
        Get
            GetPlotDevicesOLD = Nothing
            Try
                If SetOrAddActiveDoc() = False Then
                    MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plot Devices)", "Attention! Error 11", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 11 GetPlotDevices", "")
                    If SetOrAddActiveDoc() = False Then
                        GetPlotDevicesOLD = Nothing
                        Exit Property
                    End If
                End If
            Catch ex As Exception
                Exit Property
            End Try

            ' Unlike GetPlotDevices, refresh and fetch are tried once with no retry, so their
            ' exceptions reach the caller.
            With oActiveDoc.ActiveLayout
                .RefreshPlotDeviceInfo()
                GetPlotDevicesOLD = .GetPlotDeviceNames
            End With
        End Get
    End Property

    Public Property PlotterNameOLD() As String
        Get
            Return oActiveDoc.ActiveLayout.ConfigName
        End Get
        Set(ByVal sPrinterName As String)
            ' On an error, only the invalid-printer error number produces a message; any other
            ' error ends the setter silently.
            On Error GoTo ErrorHandler
            If SetOrAddActiveDoc() = True Then
                oActiveDoc.ActiveLayout.ConfigName = sPrinterName
            Else
                MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plotter Name)", "Attention! Error 07", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 07 PlotterName", "")
            End If
            ' Stops the success path from running into the handler below.
            Exit Property
ErrorHandler:
            If Err.Number = -2145386493 Then
                MsgBox("Printer name is invalid.")
            End If
        End Set
    End Property

    Public ReadOnly Property Get_PlotterName() As String
        Get
            Return oActiveDoc.ActiveLayout.ConfigName
        End Get
    End Property

    ''' <summary>
    ''' Returns "" on success, or a readable message when the document is unavailable or assigning
    ''' the device fails.
    ''' </summary>
    Public Function Set_PlotterName(ByVal Value As String) As String
        On Error GoTo ErrorHandler
        If SetOrAddActiveDoc() = True Then
            oActiveDoc.ActiveLayout.ConfigName = Value
        Else
            MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plotter Name)", "Attention!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return "AutoCAD is not responding!"
        End If
        ' Returning here keeps the success path from falling into the error handler. Any error
        ' other than the invalid-printer number returns its description.
        Return ""
ErrorHandler:
        If Err.Number = -2145386493 Then
            Return "Printer name is invalid."
        End If
        Return Err.Description
    End Function

    Public ReadOnly Property GetMediaSizes() As Object()
        Get
            ' Refresh, then paper units, then names: each device refresh is followed by reapplying
            ' iPlotPaperUnits before the media list is read.
            If SetOrAddActiveDoc() Then
                With oActiveDoc.ActiveLayout
                    .RefreshPlotDeviceInfo()
                    PlotPaperUnits = iPlotPaperUnits
                    GetMediaSizes = .GetCanonicalMediaNames()
                End With
            Else
                MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Media Sizes)", "Attention! Error 08", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 08 GetMediaSizes", "")
                ' Nothing is returned when no document can be obtained, after the user is warned
                ' and the event logged.
                GetMediaSizes = Nothing
            End If
        End Get
    End Property

    Public Property PlotPaperUnits() As Integer
        Get
            Return oActiveDoc.ActiveLayout.PaperUnits
        End Get
        Set(ByVal Value As Integer)
            ' A rejected unit value is ignored, leaving the layout's previous units in place.
            Try
                oActiveDoc.ActiveLayout.PaperUnits = Value
            Catch ex As Exception
            End Try

        End Set
    End Property

    Public WriteOnly Property CenterPlot() As Boolean
        Set(ByVal Value As Boolean)
            Try
                ' Errors are ignored, so a layout that refuses centering keeps its earlier
                ' setting.
                oActiveDoc.ActiveLayout.CenterPlot = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Offsets are given in millimetres and converted when the drawing's INSUNITS is 1. For
    ''' example, 254 and 50.8 become 10 and 2. Errors are only logged.
    ''' </summary>
    Public Sub PlotOrigin(ByVal dXoffset As Double, ByVal dYoffset As Double)
        Try
            If CInt(oActiveDoc.GetVariable("INSUNITS")) = 1 Then 'Units are being set to Imperial (Inches) by default
                dXoffset = dXoffset / 25.4
                dYoffset = dYoffset / 25.4
            End If
            ' A two-element array, X at index 0 and Y at index 1, is the form assigned to
            ' PlotOrigin.
            Dim dPlotOffset(1) As Double
            dPlotOffset(0) = dXoffset
            dPlotOffset(1) = dYoffset
            oActiveDoc.ActiveLayout.PlotOrigin = dPlotOffset
        Catch ex As Exception
            WriteToErrorLog(Title.Common_Error, ex.Message, "")
        End Try
    End Sub

    Public Property PaperSize() As String
        Get
            With oActiveDoc.ActiveLayout
                .RefreshPlotDeviceInfo() 'Paper Units property is available once refreshed
                ' Getter with a side effect: it also pushes iPlotPaperUnits into the layout before
                ' the name is returned.
                PlotPaperUnits = iPlotPaperUnits
                Return .CanonicalMediaName
            End With
        End Get
        Set(ByVal value As String)
            If SetOrAddActiveDoc() = True Then
                With oActiveDoc.ActiveLayout
                    Try
                        ' A name the device does not accept is logged together with the value and
                        ' not raised, so the caller cannot tell it failed.
                        .CanonicalMediaName = value
                    Catch ex As Exception
                        WriteToErrorLog(Title.Common_Error, ex.Message & " " & value, "")
                    End Try
                End With
                Exit Property
            Else
                MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Paper Size)", "Attention! Error 09", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 09 PaperSize", "")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Retries for up to 300 one-second rounds. Only the busy error number recognised by
    ''' PlotActiveDocEffective leads to another round; any other exception is logged here and ends
    ''' with False at once.
    ''' </summary>
    Public Function PlotActiveDoc() As Boolean
        Try
            For i = 1 To 300 '300 seconds = 5 minutes
                ' Pumps UI messages so the form stays responsive during the repeated attempts.
                Windows.Forms.Application.DoEvents()
                If PlotActiveDocEffective() = False Then
                    Threading.Thread.Sleep(1000)
                Else
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            WriteToErrorLog(Title.Common_Error, "PlotActiveDoc: " & ex.ToString, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Up to 5 tries, 200 ms apart. Each failure is logged, and False means all 5 failed.
    ''' </summary>
    Public Function Set_NumberOfCopies(ByVal iNumberOfCopies As Integer) As Boolean
        Dim CntrTry As Integer = 5
        For j = 1 To CntrTry
            Try
                oActiveDoc.Plot.NumberOfCopies = iNumberOfCopies
                Return True
            Catch ex As Exception
                WriteToErrorLog(Title.Common_Error, "Set_NumberOfCopies: " & ex.ToString, "")
                ResponsiveSleep(200)
            End Try
        Next
        Return False
    End Function

    Private Function PlotActiveDocEffective() As Boolean
        Try
            oActiveDoc.Plot.PlotToDevice()
            Return True
        Catch ex As Exception When Err.Number = -2147467259
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the output name from the document name, optionally "-" plus the layout name, then
    ''' plots to that file with up to 300 one-second retries. The spool folder is created when
    ''' missing.
    ''' </summary>
    Public Function PlotToFileActiveDoc(ByVal sSpoolPath As String, ByVal bExport_Include_layout_name As Boolean, Optional ByVal sSelectedPlotter As String = "") As Boolean
        Try
            Windows.Forms.Application.DoEvents()
            If System.IO.Directory.Exists(Path_FixTrailingSeparator(sSpoolPath, "")) = False Then
                System.IO.Directory.CreateDirectory(Path_FixTrailingSeparator(sSpoolPath, ""))
            End If
            Dim sPlotFileName As String
            ' A .pc3 plotter adds ".pdf" only when its name contains "PDF" (case-sensitive);
            ' otherwise no extension is added. For example, A.dwg on layout Layout1 with the
            ' layout name included becomes A-Layout1.pdf. Any other plotter gets .plt.
            If sSelectedPlotter.EndsWith(".pc3") Then 'when PDF Printers are set
                If bExport_Include_layout_name Then
                    sPlotFileName = Path_FixTrailingSeparator(sSpoolPath, "") & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "-" & oActiveDoc.ActiveLayout.Name
                Else
                    sPlotFileName = Path_FixTrailingSeparator(sSpoolPath, "") & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name)
                End If
                If sSelectedPlotter.Contains("PDF") Then
                    sPlotFileName = sPlotFileName & ".pdf"
                End If
            Else
                If bExport_Include_layout_name Then
                    sPlotFileName = Path_FixTrailingSeparator(sSpoolPath, "") & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "-" & oActiveDoc.ActiveLayout.Name & ".plt"
                Else
                    sPlotFileName = Path_FixTrailingSeparator(sSpoolPath, "") & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & ".plt"
                End If

            End If
            For i = 1 To 300 '300 seconds = 5 minutes
                If PlotToFileActiveDocEffective(sPlotFileName, sSelectedPlotter) = False Then
                    Threading.Thread.Sleep(1000)
                Else
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            WriteToErrorLog(Title.Common_Error, "PlotToFileActiveDoc: " & ex.ToString, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The second argument is accepted but not used; the file name alone is passed to PlotToFile.
    ''' </summary>
    Private Function PlotToFileActiveDocEffective(ByVal sPlotFileName As String, Optional sPC3File As String = "") As Boolean
        Try
            oActiveDoc.Plot.PlotToFile(sPlotFileName)
            Return True
        Catch ex As Exception When Err.Number = -2147467259
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The spool path is joined as given, without adding a separator, so it must already end with
    ''' one.
    ''' </summary>
    Public Sub PlotToOtherFormatActiveDoc(ByVal sSpoolPath As String)
        Windows.Forms.Application.DoEvents()
        If System.IO.Directory.Exists(sSpoolPath) = False Then
            System.IO.Directory.CreateDirectory(sSpoolPath)
        End If
        ' Dots are removed only from the name part, after the extension is dropped. For example,
        ' A.dwg and layout Lay.1 give A_Lay1, while dots in the spool path are kept.
        Dim sPlotFileName As String = sSpoolPath & (System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "_" & oActiveDoc.ActiveLayout.Name).Replace(".", "")
        oActiveDoc.Plot.NumberOfCopies = 1
        ' Ends silently after 300 failed rounds; the caller gets no result, and exceptions other
        ' than the busy error propagate.
        For i = 1 To 300 '300 seconds = 5 minutes
            If PlotToFileActiveDocEffective(sPlotFileName, "") = True Then
                Exit For
            Else
                Threading.Thread.Sleep(1000)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Up to 11 attempts, with pauses growing by 100 ms per attempt (100, 200 ... 1100 ms). Returns
    ''' False with no message for an unrecognised plotter name, and with a message for an empty
    ''' layout.
    ''' </summary>
    Public Function Export(ByVal sPathConvertedFile As String, ByVal sSelectedPlotter As String, Optional ByRef sReturnMessage As String = "") As Boolean
        Dim lNumResults As Integer
        Dim oSelSets, oSset, oItem As Object

        For CrtTransferAttemps = 1 To 11
            Try

                oSelSets = oActiveDoc.SelectionSets
                ' An existing set named MySelSet is deleted first so the Add below does not meet a
                ' set with the same name.
                For Each oItem In oSelSets
                    If oItem.Name = "MySelSet" Then
                        oSelSets.Item("MySelSet").Delete()
                        Exit For
                    End If
                Next
                ' oItem now holds the freshly added set. DXF and EPS export that set, while BMP,
                ' SAT and WMF export the one from CreateSSet.
                oItem = oSelSets.Add("MySelSet")

                oSset = CreateSSet(False, "oSset", 5, lNumResults)
                ' An empty selection returns immediately without further attempts, since retrying
                ' would not change the layout's contents.
                If oSset.Count < 1 Then
                    sReturnMessage = "Layout is empty and cannot be processed!"
                    Return False
                End If
                If sSelectedPlotter = "DWG To BMP" Then
                    Dim sFileName As String = sPathConvertedFile & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sFileName, "bmp", oSset)
                    Return True
                ElseIf sSelectedPlotter = "DWG To DXF" Then
                    ' DXF uses the document name alone. The other formats join the document and
                    ' layout names with a comma.
                    Dim sFileName As String = sPathConvertedFile & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name)
                    oActiveDoc.Export(sFileName, "dxf", oItem)
                    Return True
                ElseIf sSelectedPlotter = "DWG To EPS" Then
                    Dim sFileName As String = sPathConvertedFile & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sFileName, "eps", oItem)
                    Return True
                ElseIf sSelectedPlotter = "DWG To SAT" Then
                    Dim sFileName As String = sPathConvertedFile & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sFileName, "sat", oSset)
                    Return True
                ElseIf sSelectedPlotter = "DWG To WMF" Then
                    Dim sFileName As String = sPathConvertedFile & System.IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sFileName, "wmf", oSset)
                    Return True
                End If
                Return False

            Catch ex As Exception
                ' The last attempt's error is handed back with the False.
                sReturnMessage = ex.Message
                ResponsiveSleep(100 * CrtTransferAttemps)
            End Try
        Next CrtTransferAttemps
        Return False
    End Function

    Public ReadOnly Property GetPlotStyleTable() As Object()
        Get
            ' Refreshing first makes the style table list match the current device configuration.
            oActiveDoc.ActiveLayout.RefreshPlotDeviceInfo()
            GetPlotStyleTable = oActiveDoc.ActiveLayout.GetPlotStyleTableNames()
        End Get
    End Property
    ''' <summary>
    ''' Returns a one-column table of page setup names. It reads the field directly, so with no
    ''' document it returns the empty table with just the column.
    ''' </summary>
    Public Function Get_PlotConfigurations() As DataTable
        Dim dtConfig As New DataTable
        dtConfig.Columns.Add("Page Setup Name")
        If m_oActiveDoc IsNot Nothing Then
            For Each oItem In m_oActiveDoc.PlotConfigurations
                dtConfig.Rows.Add(oItem.Name)
            Next
        End If
        Return dtConfig
    End Function

    ''' <summary>
    ''' Picks the table matching PSTYLEMODE: 1 takes the CTB name and 0 the STB name, and CTB is
    ''' checked first when both are given. For example, mode 0 with only a CTB name returns the
    ''' mismatch message. Both empty returns "" and changes nothing.
    ''' </summary>
    Public Function SetPlotStyleTable(ByVal sCTB_PlotStyleTable As String, ByVal sSTB_PlotStyleTable As String) As String
        Try
            Dim iPlotStyleMode As Integer
            iPlotStyleMode = AcadPStyleModeVar
            If sCTB_PlotStyleTable.Length <> 0 AndAlso iPlotStyleMode = 1 Then
                oActiveDoc.ActiveLayout.PlotWithPlotStyles = True
                oActiveDoc.ActiveLayout.StyleSheet = sCTB_PlotStyleTable
                Return ""
            ElseIf sSTB_PlotStyleTable.Length <> 0 AndAlso iPlotStyleMode = 0 Then
                oActiveDoc.ActiveLayout.PlotWithPlotStyles = True
                oActiveDoc.ActiveLayout.StyleSheet = sSTB_PlotStyleTable
                Return ""

            ElseIf sCTB_PlotStyleTable.Length <> 0 Then
                Return "The selected Plot Style does not match the type of drawing! (" & sCTB_PlotStyleTable & ")"
            ElseIf sSTB_PlotStyleTable.Length <> 0 Then
                Return "The selected Plot Style does not match the type of drawing! (" & sSTB_PlotStyleTable & ")"
            End If
            Return ""

        Catch ex As Exception
            WriteToErrorLog(Title.Common_Error, "SetPlotStyleTable: " & ex.ToString, "")
            Return ex.ToString
        End Try
    End Function

    Public ReadOnly Property AcadPStyleModeVar() As Integer
        Get
            If SetOrAddActiveDoc() Then

                ' The variable comes back as an Object and is converted implicitly to Integer.
                AcadPStyleModeVar = oActiveDoc.GetVariable("PSTYLEMODE")
            Else
                MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(PStyle Mode)", "Attention! Error 10", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                WriteToErrorLog(Title.Common_Error, "AutoCAD is not responding! Error 10 AcadPStyleModeVar", "")
                ' The fallback of 0 makes SetPlotStyleTable follow its STB branch when no document
                ' is available.
                AcadPStyleModeVar = 0
            End If
        End Get
    End Property


End Class
