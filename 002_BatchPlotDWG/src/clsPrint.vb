' Sends plot output to printers in three ways: raw bytes through the Windows spooler API, a file
' copy onto the printer name, and an image drawn with the shared PrintDocument. A splice workflow
' appends each .plt file in a temp spool folder onto one uniquely named file. It sends that file
' when the folder's total size passes a threshold or when Spooling is called. The splice methods
' share m_sSpoolPath and m_sSplicedFileName. PrintGraphics hands the image path to its PrintPage
' handler through m_sPathFileNameExt.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Base

Public Class clsPrint
    ''' <summary>
    ''' One shared document is reused by every PrintGraphics call, and the PrintPage handler is
    ''' attached and removed around each print.
    ''' </summary>
    Friend Shared WithEvents PrintDocument1 As New PrintDocument

#Region "Decls"
    ''' <summary>
    ''' The PrintPage handler gets only event args, so the image path reaches it through this field.
    ''' </summary>
    Private Shared m_sPathFileNameExt As String
#End Region

#Region "API"
    ''' <summary>
    ''' These are the wide-character entry points, with ExactSpelling so the names match the DLL
    ''' exports. SetLastError lets Marshal.GetLastWin32Error read the failure code.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterW", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function OpenPrinter(ByVal src As String, _
                                ByRef hPrinter As IntPtr, _
                                ByVal pd As Int32 _
        ) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function ClosePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterW", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartDocPrinter(ByVal hPrinter As IntPtr, ByVal level As Int32, ByRef pDI As DOCINFOW) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndDocPrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", SetLastError:=True, _
    CharSet:=CharSet.Unicode, ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function WritePrinter(ByVal hPrinter As IntPtr, ByVal pBytes As IntPtr, ByVal dwCount As Int32, ByRef dwWritten As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Matches the level-1 document info layout that StartDocPrinter takes: three wide-string
    ''' pointers.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure DOCINFOW
        <MarshalAs(UnmanagedType.LPWStr)> Public pDocName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pDataType As String
    End Structure
#End Region

#Region "Methods"
    'http://msdn.microsoft.com/en-us/library/windows/desktop/dd162469(v=vs.85).aspx
    Public Shared Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal pBytes As IntPtr, _
                                            ByVal dwCount As Int32, ByVal szFileName As String) As Boolean

        Dim hPrinter As IntPtr

        Dim di As DOCINFOW

        di = New DOCINFOW

        di.pDocName = szFileName
        ' The RAW data type makes the spooler pass the bytes to the printer unchanged, so the file
        ' must already be in the printer's language.
        di.pDataType = "RAW"

        Dim dwWritten As Int32
        Dim bSuccess As Boolean = False

        ' Each End or Close call runs only when its matching Start or Open succeeded, which keeps
        ' the spooler calls balanced. The result reflects WritePrinter alone.
        If OpenPrinter(szPrinterName, hPrinter, 0) Then
            If StartDocPrinter(hPrinter, 1, di) Then
                If StartPagePrinter(hPrinter) Then
                    bSuccess = WritePrinter(hPrinter, pBytes, dwCount, dwWritten)
                    EndPagePrinter(hPrinter)
                End If
                EndDocPrinter(hPrinter)
            End If
            ClosePrinter(hPrinter)
        End If

        If bSuccess = False Then
            Marshal.GetLastWin32Error()
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Reads the whole file into one unmanaged buffer. That buffer is sent iCopies times, each as a
    ''' separate print job, and the last send decides the result. With iCopies 0 nothing is sent and
    ''' False is returned.
    ''' </summary>
    Public Shared Function SendFileToPrinter(ByVal szPrinterName As String, ByVal szFileName As String, _
                                           ByRef iCopies As Integer) As Boolean
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.DEBUG_LOG, "PrinterName: " & szPrinterName, "")
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.DEBUG_LOG, "FileName: " & szFileName, "")

        'Open The File
        Dim FS As New IO.FileStream(szFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

        'Read the contents of the file into the array
        Dim bytes() As Byte = (New BinaryReader(FS)).ReadBytes(FS.Length)

        'Allocate some unmanaged memory for those bytes
        Dim pUnmanagedBytes As IntPtr = Marshal.AllocCoTaskMem(FS.Length)

        'Copy the managed byte array into the unmanaged array
        Marshal.Copy(bytes, 0, pUnmanagedBytes, FS.Length)

        'Send the unmanaged bytes to the printer
        Dim bResult As Boolean
        Dim iCount As Integer

        For iCount = 1 To iCopies
            bResult = SendBytesToPrinter(szPrinterName, pUnmanagedBytes, FS.Length, szFileName)
        Next

        'Free the unmanaged memory that you allocated earlier
        Marshal.FreeCoTaskMem(pUnmanagedBytes)
        ' The stream stays open until every copy has been sent.
        FS.Close()

        Return bResult
    End Function

    ''' <summary>
    ''' Copies the file onto szPrinterName as if it were a destination path, so the name must be a
    ''' path the file system accepts. For iCopies 3 the loop runs twice, then the final copy makes
    ''' 3. For 0 or 1 one copy is still sent. It returns True unless a copy throws.
    ''' </summary>
    Public Shared Function SendFileToPrinternew(ByVal szPrinterName As String, ByVal szFileName As String, _
                                          ByRef iCopies As Integer) As Boolean

        Dim oScriptingFileSystemObj As Object = _
                CreateObject("Scripting.FileSystemObject")

        ' The last copy is the File.Copy below, so the loop sends one fewer.
        For iLoop As Integer = 2 To iCopies
            Call oScriptingFileSystemObj.Copyfile(szFileName, szPrinterName, True)
        Next
        IO.File.Copy(szFileName, szPrinterName, True)

        Return True
    End Function


    Public Shared Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim pBytes As IntPtr
        Dim dwCount As Integer
        ' How many characters are in the string?
        dwCount = szString.Length()
        ' Assume that the printer is expecting ANSI text, and then convert
        ' the string to ANSI text.
        pBytes = Marshal.StringToCoTaskMemAnsi(szString)
        ' Send the converted ANSI string to the printer.
        Dim Result As Boolean
        ' The count is the string's character count, and the ANSI buffer is freed after the send
        ' whether or not it succeeded.
        Result = SendBytesToPrinter(szPrinterName, pBytes, dwCount, "Send String")
        Marshal.FreeCoTaskMem(pBytes)
        Return Result
    End Function

#Region "SplicePrintFiles"
    ''' <summary>
    ''' The trailing separator lets later code join a file name by plain concatenation.
    ''' </summary>
    Public Shared m_sSpoolPath As String = Path.Combine(Path.GetTempPath(), "spool\")


    ''' <summary>
    ''' This prefix marks spliced output, so SpliceFiles skips it and DeleteSplicedFiles finds it.
    ''' </summary>
    Private Shared m_sSplicedFilePattern As String = "$__TEMP__oo"
    ''' <summary>
    ''' The bare file name without a folder, empty until CreateUniqueFileName sets it. Spooling
    ''' deletes the file but keeps the name, so the next splice starts a fresh file under the same
    ''' name.
    ''' </summary>
    Private Shared m_sSplicedFileName As String
    ''' <summary>
    ''' A missing folder is created and counts as success. Otherwise every prefixed .plt file is
    ''' deleted. Any exception returns False, and files deleted before it stay deleted.
    ''' </summary>
    Public Shared Function DeleteSplicedFiles() As Boolean
        Try
            If Not Directory.Exists(m_sSpoolPath) Then
                Directory.CreateDirectory(m_sSpoolPath)
            Else
                Dim arrFiles() As String = Directory.GetFiles(clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, ""), _
                                                                "$__TEMP__oo*.plt")

                For Each Temp As String In arrFiles
                    File.Delete(Temp)
                Next
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Shared Sub CreateUniqueFileName(ByVal sPattern As String)
        Try
            Dim sTempName As String
            Dim i As Integer = 1
            Do
                ' Each "*" in the pattern becomes the counter, so pattern "*" tries
                ' $__TEMP__oo1.plt, then $__TEMP__oo2.plt, and so on. If all 1000 names are taken,
                ' the previous name is kept.
                sTempName = (m_sSplicedFilePattern & sPattern).Replace("*", i) & ".plt"
                If Not File.Exists(clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, "") & sTempName) Then
                    m_sSplicedFileName = sTempName
                    Exit Do
                End If
                i += 1
            Loop While i <= 1000
        Catch ex As Exception
            m_sSplicedFileName = ""
        End Try
    End Sub

    ''' <summary>
    ''' Only when a spliced file exists, this sums the sizes of every file in the spool folder,
    ''' including the spliced file. For example, 300,000,000 bytes spliced plus an 80,000,000-byte
    ''' new plot gives 380,000,000. That is over the limit, so the spliced file is sent and deleted
    ''' before the new plot is appended.
    ''' </summary>
    Private Shared Sub CheckFileSize(ByVal sPrinterName As String)
        If Not Directory.Exists(m_sSpoolPath) Then
            Directory.CreateDirectory(m_sSpoolPath)
        Else
            Dim iFileToSize As Long
            Dim arrFileSpool() As String = Directory.GetFiles(m_sSpoolPath, "*.*")

            If File.Exists(m_sSpoolPath & m_sSplicedFileName) Then
                For i As Integer = 0 To UBound(arrFileSpool)
                    Dim fInfo As New FileInfo(arrFileSpool(i))
                    iFileToSize = iFileToSize + fInfo.Length
                Next i
                '375000000,375 MB   Hp Designjet 5500 no support 1024 RES scale. 
                If iFileToSize > 375000000 Then   '375 MB
                    Spooling(sPrinterName)
                End If
            End If
        End If
    End Sub
    Public Shared Sub SpliceFiles(ByVal sPrinterName As String)
        If m_sSplicedFileName = "" Then
            CreateUniqueFileName("*")
        End If

        ' With no folder there is nothing to splice.
        If Not Directory.Exists(m_sSpoolPath) Then Exit Sub

        CheckFileSize(sPrinterName)

        Dim arrFiles() As String = Directory.GetFiles(m_sSpoolPath, "*.plt")

        For Each sFile As String In arrFiles
            ' Skipping prefixed files keeps the spliced output from being appended onto itself.
            If Not sFile.Contains(m_sSplicedFilePattern) Then
                clsLogToFile.WriteToErrorLog(clsLogToFile.Title.DEBUG_LOG, "File: " & sFile, "")
                clsLogToFile.WriteToErrorLog(clsLogToFile.Title.DEBUG_LOG, "SpoolPath \\ SplicedFileName: " & clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, "") & m_sSplicedFileName, "")
                DoSpliceFiles(sFile, clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, "") & m_sSplicedFileName)
                ' Each source is deleted right after its bytes are appended, so it is spliced only
                ' once.
                File.Delete(sFile)
            End If
        Next
    End Sub

    Private Shared Sub DoSpliceFiles(ByRef sFileIn As String, ByRef sFileOut As String)
        ' The whole input is held in memory while it is appended.
        Dim arrBytes() As Byte = File.ReadAllBytes(sFileIn)
        Dim oFileOut As FileStream
        If IO.File.Exists(sFileOut) Then
            oFileOut = New FileStream(sFileOut, FileMode.Append, FileAccess.Write)
        Else
            oFileOut = New FileStream(sFileOut, FileMode.Create, FileAccess.Write)
        End If

        oFileOut.Write(arrBytes, 0, arrBytes.Length)
        oFileOut.Close()
    End Sub


    ''' <summary>
    ''' Sends one raw copy of the current spliced file through SendFileToPrinter.
    ''' </summary>
    Public Shared Sub Spooling(ByVal sPrinterName As String)

        If File.Exists(m_sSpoolPath & m_sSplicedFileName) Then
            ' The spliced file is deleted only once it reached the printer; otherwise it stays for
            ' the next send.
            If clsPrint.SendFileToPrinter(sPrinterName, m_sSpoolPath & m_sSplicedFileName, 1) Then
                ' Forcing a collection and running pending finalizers releases any file handle
                ' held by an unreferenced object before the delete.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                File.Delete(m_sSpoolPath & m_sSplicedFileName)
            End If
        Else
            clsLogToFile.WriteToErrorLog(clsLogToFile.Title.SYSTEM_ERROR_LOG, "Plot file not found. Verify that the selected plotter functions correctly. PrinterName: " & sPrinterName, "")
        End If
    End Sub
#End Region

#Region "PrintImage" 'System.Drawing.Printing
    Public Shared Function PrintGraphics(ByVal sPathFileNameExt As String, _
                                        ByVal sPrinterName As String, _
                                        ByVal sPaperName As String, _
                                        ByVal bLandscape As Boolean _
 ) As Boolean
        m_sPathFileNameExt = sPathFileNameExt

        Try
            AddHandler PrintDocument1.PrintPage, AddressOf GraphicPrint
            PrintDocument1.PrinterSettings.PrinterName = sPrinterName

            For iPaperSizes As Integer = 0 To PrintDocument1.PrinterSettings.PaperSizes.Count - 1
                ' Paper is matched by the PaperKind enum name, such as "A4". If several sizes
                ' match, the last one wins. With no match, the printer's default paper stays.
                If PrintDocument1.PrinterSettings.PaperSizes.Item(iPaperSizes).Kind.ToString() = sPaperName Then
                    PrintDocument1.DefaultPageSettings.PaperSize = PrintDocument1.PrinterSettings.PaperSizes.Item(iPaperSizes)
                End If
            Next
            ' Print runs the PrintPage handler once. The handler never sets HasMorePages, so one
            ' page is printed.
            PrintDocument1.Print()
            ' Removing the handler, here and on failure, keeps repeat calls from attaching it more
            ' than once.
            RemoveHandler PrintDocument1.PrintPage, AddressOf GraphicPrint
            Return True
        Catch ex As Exception
            RemoveHandler PrintDocument1.PrintPage, AddressOf GraphicPrint
            clsError.FormatErrorText(ex, "")

            Return False
        End Try
    End Function

    Private Shared Sub GraphicPrint(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Dim img As Image = Image.FromFile(m_sPathFileNameExt)
        ' Converts pixels to hundredths of an inch, the unit of MarginBounds. For example, 3000 px
        ' at 300 dpi gives 1000.
        Dim width As Double = (img.Width * 100) / (img.HorizontalResolution)
        Dim height As Double = (img.Height * 100) / (img.VerticalResolution)
        ' Example: width 1000 against a 650 margin gives factor 1.54, and height 800 against 900
        ' gives 0.89. The width factor wins, so the image is drawn at 650 by 520.
        Dim dWidthFactor As Double = width / e.MarginBounds.Width
        Dim dHeightFactor As Double = height / e.MarginBounds.Height

        If dWidthFactor > 1 Or dHeightFactor > 1 Then
            ' The larger factor fits both sides inside the margins.
            If dWidthFactor > dHeightFactor Then
                width = width / dWidthFactor
                height = height / dWidthFactor
            Else
                width = width / dHeightFactor
                height = height / dHeightFactor
            End If
        End If
        ' Orientation follows the image's pixel shape, and a square image stays portrait.
        If img.Width > img.Height Then
            e.PageSettings.Landscape = True
        Else
            e.PageSettings.Landscape = False
        End If
        ' The image is drawn at the graphics origin, not at the corner of MarginBounds.
        e.Graphics.DrawImage(img, 0, 0, CInt(width), CInt(height))
        img.Dispose()
    End Sub
#End Region
#End Region

End Class
