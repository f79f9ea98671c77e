Imports Microsoft.Reporting.WinForms
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text

''' <summary>
''' Prints a LocalReport straight to a named printer without preview. StartPrinting builds an
''' instance and calls Run, which must call Export before Print. Export renders each page into its
''' own EMF MemoryStream in m_streams. Print then draws those streams one per PrintPage callback.
''' Dispose closes the streams afterwards.
''' </summary>
Public Class clsPrintLocalReportNoPreview
    Implements IDisposable

    Public Sub New(sPrinterName As String, oLocalReportInstance As LocalReport, dPageWidth As Double, dPageHeight As Double)
        m_sPrinterName = sPrinterName
        m_dPageWidth = dPageWidth
        m_dPageHeight = dPageHeight

        m_oLocalReportInstance = oLocalReportInstance

    End Sub

    Public Shared Sub StartPrinting(ByRef sPrinterName As String, oLocalReportInstance As LocalReport, dPageWidth As Double, dPageHeight As Double)
        ' Using makes Dispose close the page streams even when Print throws.
        Using clsPrintLocalReportNoPreviewInstance As New clsPrintLocalReportNoPreview(sPrinterName, oLocalReportInstance, dPageWidth, dPageHeight)
            clsPrintLocalReportNoPreviewInstance.Run()
        End Using
    End Sub

    Private Sub Export()
        ' Invariant culture keeps "." as the decimal separator, so 8.5 becomes "8.5in" under any
        ' regional setting.
        Dim deviceInfo As String = "<DeviceInfo>  <OutputFormat>EMF</OutputFormat><PageWidth>" & m_dPageWidth.ToString(Globalization.CultureInfo.InvariantCulture) & "in</PageWidth><PageHeight>" & m_dPageHeight.ToString(Globalization.CultureInfo.InvariantCulture) & "in</PageHeight></DeviceInfo>"
        Dim warnings As Warning() = Nothing
        m_streams = New List(Of Stream)()

        Try
            ' Render calls CreateStream once per page, so m_streams ends with one stream per
            ' rendered page.
            m_oLocalReportInstance.Render("Image", deviceInfo, AddressOf CreateStream, warnings)

            'Stop that waitresponse/error when the Printer icon 
            'launches the windows peripheral printers option frame
            'upon first time use for that instance
        Catch ex As Exception

            Dim exx As Exception
            ' The error itself is reported first, then each inner one.
            exx = ex
            Do While exx IsNot Nothing
                ' If FormatErrorText returns True for any exception in the chain, the process ends
                ' at once with exit code 0. Otherwise the inner exceptions are walked and Export
                ' carries on. Print then throws if no page streams were created.
                If clsError.FormatErrorText(exx, "") = True Then
                    Environment.Exit(0)
                End If
                exx = exx.InnerException
            Loop


        End Try

        For Each stream As Stream In m_streams
            ' Rendering leaves each stream positioned at its end, so each one is rewound for
            ' Metafile to read from the start.
            stream.Position = 0
        Next
    End Sub

    Private Function CreateStream(name As String, fileNameExtension As String, encoding As Encoding,
        mimeType As String, willSeek As Boolean) As Stream
        Dim stream As Stream = New MemoryStream()
        m_streams.Add(stream)
        Return stream
    End Function

    Private Sub PrintPage(sender As Object, ev As PrintPageEventArgs)
        ' m_currentPageIndex, reset to 0 in Print, picks which page stream this callback draws.
        Dim pageImage As New Metafile(m_streams(m_currentPageIndex))

        ' Adjust rectangular area with printer margins.
        Dim adjustedRect As New Rectangle(ev.PageBounds.Left - CInt(ev.PageSettings.HardMarginX),
            ev.PageBounds.Top - CInt(ev.PageSettings.HardMarginY),
            ev.PageBounds.Width,
            ev.PageBounds.Height)

        ' Draw a white background for the report
        ev.Graphics.FillRectangle(Brushes.White, adjustedRect)

        ' Draw the report content
        ev.Graphics.DrawImage(pageImage, adjustedRect)
        pageImage.Dispose()

        ' Prepare for the next page. Make sure we haven't hit the end.
        m_currentPageIndex += 1
        ' With 3 streams the callbacks draw indexes 0, 1 and 2, and HasMorePages turns False after
        ' the third.
        ev.HasMorePages = (m_currentPageIndex < m_streams.Count)
    End Sub

    Private Sub Print()
        If m_streams Is Nothing OrElse m_streams.Count = 0 Then
            Throw New Exception("Error: no stream to print.")
        End If
        Dim printDoc As New PrintDocument()

        ' PaperSize takes hundredths of an inch, so an 8.5 by 11 inch page becomes 850 by 1100.
        Dim ps As New PaperSize("Custom Paper Size", CInt(m_dPageWidth * 100), CInt(m_dPageHeight * 100))
        ps.RawKind = PaperKind.Custom ' Make sure to set the PaperKind as Custom, otherwise your paper size value will be overriden
        printDoc.DefaultPageSettings.PaperSize = ps
        printDoc.PrinterSettings.DefaultPageSettings.PaperSize = ps
        printDoc.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)   ' Set some margins if necessary.
        printDoc.PrinterSettings.PrinterName = m_sPrinterName
        ' IsValid is False when no installed printer has this name.
        If Not printDoc.PrinterSettings.IsValid Then

            Throw New Exception("Error: cannot find the printer " & m_sPrinterName & ".")

        Else

            AddHandler printDoc.PrintPage, AddressOf PrintPage
            m_currentPageIndex = 0
            printDoc.Print()

        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_streams IsNot Nothing Then
            For Each s As Stream In m_streams
                ' Setting m_streams to Nothing makes a second Dispose call do nothing.
                s.Close()
            Next
            m_streams = Nothing
        End If
    End Sub

    Private m_currentPageIndex As Integer
    Private m_streams As IList(Of Stream)
    Dim m_sPrinterName As String
    Dim m_dPageWidth As Double
    Dim m_dPageHeight As Double
    Dim m_oLocalReportInstance As LocalReport

    Private Sub Run()
        Export()
        Print()
    End Sub


End Class
