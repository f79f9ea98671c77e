''' <summary>
''' Excel automation by late binding on "Excel.Application": one application, its current workbook
''' and current sheet.
''' </summary>
Public Class clsExcel
    Implements IDisposable

#Region "Declarations"
    Private m_oExcel As Object
    Private m_oWorkBook As Object
    Private m_oSheet As Object
#End Region

#Region "Properties"
    Public ReadOnly Property ExcelApp() As Object
        Get
            Return m_oExcel
        End Get
    End Property

    ''' <summary>
    ''' The current workbook. Set with a workbook, or with the name or file path of one: an open
    ''' workbook of that name or path is taken, otherwise the file is opened.
    ''' </summary>
    Public Property MyWorkBook() As Object
        Get
            Return m_oWorkBook
        End Get
        Set(ByVal value As Object)
            If Not TypeOf value Is String Then
                m_oWorkBook = value
                Exit Property
            End If
            Dim sName As String = CStr(value)
            For i As Integer = 1 To m_oExcel.Workbooks.Count
                Dim oBook As Object = m_oExcel.Workbooks(i)
                If String.Compare(oBook.Name, sName, True) = 0 Or String.Compare(oBook.FullName, sName, True) = 0 Then
                    m_oWorkBook = oBook
                    Exit Property
                End If
            Next
            m_oWorkBook = m_oExcel.Workbooks.Open(sName)
        End Set
    End Property

    ''' <summary>
    ''' The current sheet. Set with a sheet, or with the name of a sheet of MyWorkBook.
    ''' </summary>
    Public Property MySheet() As Object
        Get
            Return m_oSheet
        End Get
        Set(ByVal value As Object)
            If TypeOf value Is String Then
                m_oSheet = m_oWorkBook.Sheets(CStr(value))
            Else
                m_oSheet = value
            End If
        End Set
    End Property

    Public Property DisplayAlerts() As Boolean
        Get
            Return m_oExcel.DisplayAlerts
        End Get
        Set(ByVal value As Boolean)
            m_oExcel.DisplayAlerts = value
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Number of running processes of that name.
    ''' </summary>
    Public Function IsProcessRunning(ByVal sProcessName As String) As Integer
        Return clsUtil.IsProcessRunning(sProcessName)
    End Function

    ''' <summary>
    ''' Attaches to the running Excel and applies the settings. With bUseActiveWorkbook the active
    ''' workbook becomes MyWorkBook. Returns 1 when attached, 0 when not.
    ''' </summary>
    Public Function ConnectToExcel(ByVal bVisible As Boolean, ByVal bInteractive As Boolean, ByVal bDisplayAlerts As Boolean, ByVal bUseActiveWorkbook As Boolean) As Integer
        Try
            m_oExcel = GetObject(, "Excel.Application")
            ApplySettings(bVisible, bInteractive, bDisplayAlerts)
            If bUseActiveWorkbook Then m_oWorkBook = m_oExcel.ActiveWorkbook
            Return 1
        Catch ex As Exception
            m_oExcel = Nothing
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Starts a new Excel with a new workbook and applies the settings.
    ''' </summary>
    Public Function StartExcel(ByVal bVisible As Boolean, ByVal bInteractive As Boolean, ByVal bDisplayAlerts As Boolean) As Boolean
        Try
            m_oExcel = CreateObject("Excel.Application")
            ApplySettings(bVisible, bInteractive, bDisplayAlerts)
            Return AddWorkbook()
        Catch ex As Exception
            m_oExcel = Nothing
            Return False
        End Try
    End Function

    Public Function AddWorkbook() As Boolean
        Try
            m_oWorkBook = m_oExcel.Workbooks.Add()
            m_oSheet = m_oWorkBook.Sheets(1)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a sheet of that name to MyWorkBook, before the first sheet when bBeforeFirst, else
    ''' after the last, and makes it MySheet.
    ''' </summary>
    Public Sub AddSheet(ByVal sName As String, ByVal bBeforeFirst As Boolean)
        Dim oSheets As Object = m_oWorkBook.Sheets
        If bBeforeFirst Then
            m_oSheet = oSheets.Add(Before:=oSheets(1))
        Else
            m_oSheet = oSheets.Add(After:=oSheets(oSheets.Count))
        End If
        m_oSheet.Name = sName
    End Sub

    ''' <summary>
    ''' Sets the fill colour (Excel colour index) of a cell of MySheet.
    ''' </summary>
    Public Sub ColorInterior(ByVal iRow As Integer, ByVal sColumn As String, ByVal iColorIndex As Integer)
        m_oSheet.Cells(iRow, CInt(sColumn)).Interior.ColorIndex = iColorIndex
    End Sub

    ''' <summary>
    ''' The letters of a column number: 1 gives "A", 27 gives "AA".
    ''' </summary>
    Public Function ColumnLetter(ByVal iColumn As Integer) As String
        Dim sLetters As String = ""
        Do While iColumn > 0
            sLetters = Chr(65 + (iColumn - 1) Mod 26) & sLetters
            iColumn = (iColumn - 1) \ 26
        Loop
        Return sLetters
    End Function

    Public Function SaveAs(ByVal sPathAndFileName As String) As Boolean
        Try
            m_oWorkBook.SaveAs(sPathAndFileName)
            Return True
        Catch ex As Exception
            clsError.FormatErrorText(ex, "")
            Return False
        End Try
    End Function

    Public Sub CloseWorkbook(ByVal bSaveChanges As Boolean)
        m_oWorkBook.Close(bSaveChanges)
        m_oWorkBook = Nothing
        m_oSheet = Nothing
    End Sub

    ''' <summary>
    ''' Quits Excel, then ends an Excel process left with that window handle or caption.
    ''' </summary>
    Public Sub EnsureProcessKilled(ByVal hWnd As IntPtr, ByVal sCaption As String)
        Try
            m_oExcel.Quit()
        Catch ex As Exception
        End Try
        m_oExcel = Nothing
        m_oWorkBook = Nothing
        m_oSheet = Nothing
        For Each oProcess As Process In Process.GetProcessesByName("excel")
            If (hWnd <> IntPtr.Zero And oProcess.MainWindowHandle = hWnd) Or oProcess.MainWindowTitle = sCaption Then
                oProcess.Kill()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the used cells of a column of MySheet into dt, a row each, into its first column
    ''' (added when dt has none). iFirstRow and iLastRow limit the rows; 0 means the sheet's first
    ''' used row and the column's last used row.
    ''' </summary>
    Public Sub ReadColumn(ByVal sColumn As String, ByRef dt As DataTable, ByVal iFirstRow As Integer, ByVal iLastRow As Integer)
        Dim oUsed As Object = m_oSheet.UsedRange
        If iFirstRow < 1 Then iFirstRow = oUsed.Row
        If iLastRow < 1 Then
            iLastRow = oUsed.Row + oUsed.Rows.Count - 1
            Do While iLastRow >= iFirstRow AndAlso CStr(m_oSheet.Cells(iLastRow, sColumn).Value & "") = ""
                iLastRow -= 1
            Loop
        End If
        If dt.Columns.Count = 0 Then dt.Columns.Add(sColumn, GetType(String))
        For iRow As Integer = iFirstRow To iLastRow
            dt.Rows.Add(CStr(m_oSheet.Cells(iRow, sColumn).Value & ""))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSheet = Nothing
        m_oWorkBook = Nothing
        m_oExcel = Nothing
    End Sub
#End Region

#Region "Private Functions"
    Private Sub ApplySettings(ByVal bVisible As Boolean, ByVal bInteractive As Boolean, ByVal bDisplayAlerts As Boolean)
        m_oExcel.Visible = bVisible
        m_oExcel.Interactive = bInteractive
        m_oExcel.DisplayAlerts = bDisplayAlerts
    End Sub
#End Region

End Class
