' A plain stand-in for Excel, written for this project's calls: an application of ProgId
' "Excel.Application" whose workbooks are kept process-wide. SaveAs writes a workbook as plain text
' (a line per sheet, column format and cell, fields URI-escaped), and Workbooks.Open reads it back.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Excel.Application")>
Public Class Application
    Private Shared ReadOnly m_oWorkbooks As New Workbooks
    ''' <summary>
    ''' These settings are Shared, so all Application objects in the process share them, unlike
    ''' separate real Excel instances, which each keep their own.
    ''' </summary>
    Public Shared Property Visible As Boolean
    Public Shared Property Interactive As Boolean = True
    Public Shared Property DisplayAlerts As Boolean = True
    Public Shared Property Caption As String = "Microsoft Excel"
    Public ReadOnly Property Workbooks As Workbooks = m_oWorkbooks

    Public ReadOnly Property ActiveWorkbook As Workbook
        Get
            Return m_oWorkbooks.Active
        End Get
    End Property

    Public Sub Quit()
        ' Quit drops every open workbook without saving or asking, whatever DisplayAlerts holds;
        ' real Excel asks about unsaved changes when alerts are on.
        m_oWorkbooks.Close(Nothing)
    End Sub
End Class

' A collection with Count and Item by 1-based index or by name.
Public MustInherit Class Items(Of T)
    Protected ReadOnly m_lst As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return m_lst.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As T
        Get
            If Not TypeOf Index Is String Then Return m_lst(CInt(Index) - 1)
            Dim i As Integer = m_lst.FindIndex(Function(o) String.Compare(CObj(o).Name, Index, True) = 0)
            If i < 0 Then Throw New ArgumentException("Subscript out of range")
            Return m_lst(i)
        End Get
    End Property
End Class

Public Class Workbooks
    Inherits Items(Of Workbook)
    Private m_iBook As Integer
    Friend Active As Workbook

    Public Function Add() As Workbook
        m_iBook += 1
        Dim oBook As New Workbook(Me, "Book" & m_iBook)
        oBook.Sheets.Add()
        Return Opened(oBook)
    End Function

    ''' <summary>
    ''' Only the text that SaveAs writes is understood here, not a real Excel file, and a book that
    ''' is already open is added again rather than returned.
    ''' </summary>
    Public Function Open(ByVal Filename As String) As Workbook
        Dim oBook As New Workbook(Me, Path.GetFileName(Filename)) With {.FullName = Path.GetFullPath(Filename)}
        Dim oSheet As Worksheet = Nothing
        For Each sLine As String In File.ReadAllLines(Filename)
            Dim s() As String = Array.ConvertAll(sLine.Split(ControlChars.Tab), AddressOf Uri.UnescapeDataString)
            Select Case s(0)
                Case "Sheet"
                    oSheet = oBook.Sheets.Add(After:=If(oBook.Sheets.Count > 0, oBook.Sheets(oBook.Sheets.Count), Nothing))
                    oSheet.Name = s(1)
                Case "Column"
                    oSheet.Formats(CInt(s(1))) = s(2)
                Case "Cell"
                    Dim oCell As Cell = oSheet.Cells(CInt(s(1)), CInt(s(2)))
                    oCell.Font.Bold = CBool(s(3))
                    oCell.Interior.ColorIndex = CInt(s(4))
                    oCell.Link = s(5)
                    ' Every value read back is a string, so a saved number or date comes back as
                    ' text, unlike a real workbook file.
                    oCell.Value = s(6)
            End Select
        Next
        Return Opened(oBook)
    End Function

    Private Function Opened(ByVal oBook As Workbook) As Workbook
        m_lst.Add(oBook)
        Active = oBook
        Return oBook
    End Function

    ' Nothing closes them all.
    Friend Sub Close(ByVal oBook As Workbook)
        If oBook Is Nothing Then m_lst.Clear() Else m_lst.Remove(oBook)
        Active = m_lst.LastOrDefault
    End Sub
End Class

Public Class Workbook
    Private ReadOnly m_oBooks As Workbooks
    Public ReadOnly Property Sheets As New Sheets
    Public Property Name As String
    Public Property FullName As String

    Friend Sub New(ByVal oBooks As Workbooks, ByVal sName As String)
        m_oBooks = oBooks
        Name = sName
        FullName = sName
    End Sub

    ''' <summary>
    ''' This always writes the stub's own text format, whatever the extension, unlike real Excel.
    ''' </summary>
    Public Sub SaveAs(ByVal Filename As String)
        Dim lst As New List(Of String)
        For i As Integer = 1 To Sheets.Count
            Dim oSheet As Worksheet = Sheets(i)
            lst.Add(Line("Sheet", oSheet.Name))
            For Each kv As KeyValuePair(Of Integer, String) In oSheet.Formats
                lst.Add(Line("Column", kv.Key, kv.Value))
            Next
            For Each c As Cell In oSheet.UsedCells
                lst.Add(Line("Cell", c.Row, c.Column, c.Font.Bold, c.Interior.ColorIndex, c.Link, c.Value))
            Next
        Next
        File.WriteAllLines(Filename, lst)
        FullName = Path.GetFullPath(Filename)
        Name = Path.GetFileName(Filename)
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Boolean = False)
        ' A book never saved, whose FullName still equals its Name, closes unsaved even when
        ' SaveChanges is True; real Excel asks for a file name instead.
        If SaveChanges And FullName <> Name Then SaveAs(FullName)
        m_oBooks.Close(Me)
    End Sub

    Private Shared Function Line(ByVal ParamArray oFields() As Object) As String
        Return String.Join(ControlChars.Tab, Array.ConvertAll(oFields, Function(o) Uri.EscapeDataString(CStr(o & ""))))
    End Function
End Class

Public Class Sheets
    Inherits Items(Of Worksheet)

    ' A new sheet "SheetN", before Before, after After, or else first.
    Public Function Add(Optional ByVal Before As Worksheet = Nothing, Optional ByVal After As Worksheet = Nothing) As Worksheet
        Dim i As Integer = m_lst.Count + 1
        Do While m_lst.Exists(Function(w) w.Name = "Sheet" & i)
            i += 1
        Loop
        Dim oSheet As New Worksheet With {.Name = "Sheet" & i}
        m_lst.Insert(If(Before IsNot Nothing, m_lst.IndexOf(Before), If(After IsNot Nothing, m_lst.IndexOf(After) + 1, 0)), oSheet)
        Return oSheet
    End Function
End Class

Public Class Worksheet
    Friend Const MaxRow As Integer = 1048576
    Private ReadOnly m_dicCells As New Dictionary(Of String, Cell)
    Friend ReadOnly Formats As New Dictionary(Of Integer, String)
    Public Property Name As String
    Public ReadOnly Property Hyperlinks As New Hyperlinks

    Public Property Cells(ByVal Row As Integer, ByVal Column As Object) As Object
        Get
            Dim iColumn As Integer = ColumnNumber(Column)
            Dim sKey As String = Row & "," & iColumn
            If Not m_dicCells.ContainsKey(sKey) Then m_dicCells(sKey) = New Cell With {.Row = Row, .Column = iColumn}
            Return m_dicCells(sKey)
        End Get
        Set(ByVal value As Object)
            Cells(Row, Column).Value = value
        End Set
    End Property

    Public ReadOnly Property Columns(ByVal Index As String) As Range
        Get
            Dim s() As String = Index.Split(":"c)
            Return New Range(Me, 1, ColumnNumber(s(0)), MaxRow, ColumnNumber(s(s.Length - 1)))
        End Get
    End Property

    Public Function Range(ByVal Cell1 As Cell, ByVal Cell2 As Cell) As Range
        Return New Range(Me, Math.Min(Cell1.Row, Cell2.Row), Math.Min(Cell1.Column, Cell2.Column), Math.Max(Cell1.Row, Cell2.Row), Math.Max(Cell1.Column, Cell2.Column))
    End Function

    ' The cells that hold a value, a format or a link; A1 when there are none.
    Public ReadOnly Property UsedRange As Range
        Get
            Dim lst As List(Of Cell) = UsedCells()
            If lst.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
            Return New Range(Me, lst.Min(Function(c) c.Row), lst.Min(Function(c) c.Column), lst.Max(Function(c) c.Row), lst.Max(Function(c) c.Column))
        End Get
    End Property

    Friend Function UsedCells() As List(Of Cell)
        Return m_dicCells.Values.Where(Function(c) CStr(c.Value & "") <> "" Or c.Font.Bold Or c.Interior.ColorIndex <> Interior.xlNone Or c.Link <> "").ToList
    End Function

    Private Shared Function ColumnNumber(ByVal Column As Object) As Integer
        If Not TypeOf Column Is String OrElse IsNumeric(Column) Then Return CInt(Column)
        Dim iColumn As Integer = 0
        For Each c As Char In CStr(Column).ToUpper
            iColumn = iColumn * 26 + Asc(c) - 64
        Next
        Return iColumn
    End Function
End Class

Public Class Cell
    Public Property Row As Integer
    Public Property Column As Integer
    Public Property Value As Object
    Public ReadOnly Property Font As New Font
    Public ReadOnly Property Interior As New Interior
    Friend Link As String = ""
End Class

Public Class Font
    Public Property Bold As Boolean
End Class

Public Class Interior
    Friend Const xlNone As Integer = -4142
    Public Property ColorIndex As Integer = xlNone
End Class

Public Class Range
    Private ReadOnly m_oSheet As Worksheet
    Private ReadOnly m_iRow2, m_iColumn1, m_iColumn2 As Integer
    Public ReadOnly Property Row As Integer
    ' Rows of a Rows range, else cells.
    Public ReadOnly Property Count As Integer

    Friend Sub New(ByVal oSheet As Worksheet, ByVal iRow1 As Integer, ByVal iColumn1 As Integer, ByVal iRow2 As Integer, ByVal iColumn2 As Integer, Optional ByVal bRows As Boolean = False)
        m_oSheet = oSheet
        Row = iRow1
        m_iColumn1 = iColumn1
        m_iRow2 = iRow2
        m_iColumn2 = iColumn2
        Count = (iRow2 - iRow1 + 1) * If(bRows, 1, iColumn2 - iColumn1 + 1)
    End Sub

    Public ReadOnly Property Rows As Range
        Get
            Return New Range(m_oSheet, Row, m_iColumn1, m_iRow2, m_iColumn2, True)
        End Get
    End Property

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(m_oSheet, 1, m_iColumn1, Worksheet.MaxRow, m_iColumn2)
        End Get
    End Property

    Public WriteOnly Property NumberFormat As String
        Set(ByVal value As String)
            For iColumn As Integer = m_iColumn1 To m_iColumn2
                m_oSheet.Formats(iColumn) = value
            Next
        End Set
    End Property

    ' Column widths are not kept: nothing is shown.
    Public Sub AutoFit()
    End Sub
End Class

Public Class Hyperlinks
    ' Links the anchor cell to Address and shows TextToDisplay (Address when none).
    Public Sub Add(ByVal Anchor As Cell, ByVal Address As String, Optional ByVal TextToDisplay As String = Nothing)
        Anchor.Link = Address
        Anchor.Value = If(TextToDisplay, Address)
    End Sub
End Class
