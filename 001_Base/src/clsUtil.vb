Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports System.IO
Imports System.Data
Imports System.Collections.ObjectModel
Imports System.Text

Public Class clsUtil


    ' Returns number of instances of process sProcessName
    Public Shared Function IsProcessRunning(ByVal sProcessName As String) As Integer

        Return UBound(Process.GetProcessesByName(sProcessName)) + 1

    End Function

    Public Shared Function GetUserName() As String
        ' gets Windows XP username
        Return Environment.UserName
    End Function

    Public Shared Function GetMachineName() As String
        ' gets XP machine name
        Return Environment.MachineName
    End Function

    ' returns application directory
    Public Shared Function GetApplicationDirectoryPath() As String
        Return clsUtil.Path_FixTrailingSeparator(My.Application.Info.DirectoryPath, "")
    End Function


    Public Shared Function BitIsSet(ByVal iNumber As Integer, ByVal iBitnum As Integer) As Boolean

        ' returns True if bit iBitnum is set in iNumber
        ' e.g. BitIsSet(102, 6) returns True (7th bit, which has value 2^6, so value = 64)

        Return (iNumber And (1 << iBitnum)) <> 0

    End Function


#Region "Compare Values"


    Public Shared Function Max(ByVal ParamArray Items() As Double) As Double
        ' Returns the largest value in the Items array.

        Dim lngCurr As Double = Items(0)
        Dim i As Integer
        Dim lngTemp As Double

        ' Search through the items for the largest value.
        For Each lngTemp In Items
            If lngTemp > lngCurr Then
                lngCurr = lngTemp
            End If
            i += 1
        Next lngTemp

        Return lngCurr

    End Function

    Public Shared Function Min(ByVal ParamArray Items() As Double) As Double
        ' Returns the smallest value in the Items array.

        Dim lngCurr As Double = Items(0)
        Dim i As Integer
        Dim lngTemp As Double

        ' Search through the items for the smallest value.
        For Each lngTemp In Items
            If lngTemp < lngCurr Then
                lngCurr = lngTemp
            End If
            i += 1
        Next lngTemp

        Return lngCurr

    End Function
#End Region

    'Always returns an integer which can be zero
    Public Shared Function BetterCInt(ByVal oExpression As Object) As Integer
        If IsDBNull(oExpression) Then
            Return 0
        ElseIf Not IsNumeric(oExpression) Then
            Return 0
        Else
            Return CInt(oExpression)
        End If
    End Function

    'Always returns either the orig value or the default value (set by the caller)
    Public Shared Function IIFStr(ByVal oExpression As Object, ByVal oTestValue As Object, ByVal oValueTrue As Object, ByVal sValueFalse As String) As Object
        If oExpression Is Nothing Then
            Return String.Empty
        ElseIf Object.Equals(oExpression, oTestValue) Then 'should never happen i.e Is Nothing
            Return oValueTrue
        Else
            Return sValueFalse
        End If
    End Function

    'Always returns a double which can be zero
    Public Shared Function BetterCDbl(ByVal oExpression As Object) As Double
        If IsDBNull(oExpression) Or Convert.ToString(oExpression) = String.Empty Then
            Return 0
        Else
            Return CDbl(oExpression)
        End If
    End Function

    'Always returns a boolean which can be false
    Public Shared Function BetterCBool(ByVal oExpression As Object) As Boolean
        If IsDBNull(oExpression) Or Convert.ToString(oExpression) = String.Empty Then
            Return False
        Else
            Return CBool(oExpression)
        End If
    End Function

    'Returns in US format. If you add culture as another paramenter then use to format into that
    'Will not add in dates. It always brings back the current datetime.now
    Public Shared Function DateTimeMM_dd_yyyy(dummy As String) As String

        Dim MyDate As DateTime = DateTime.Now

        MyDate = Convert.ToDateTime(MyDate.ToString())
        Dim DateTimeStr = MyDate.ToString("MM-dd-yyyy HH:mm:ss")

        Dim enUS As New CultureInfo("en-US", True)

        Dim dateTimeFromString As DateTime = DateTime.ParseExact(DateTimeStr, "MM-dd-yyyy HH:mm:ss", enUS)

        Return DateTimeStr

    End Function

    'Returns in US format. If you add culture as another paramenter then use to format into that
    'Will not add in dates. It always brings back the current datetime.now
    Public Shared Function DateTimeMM_dd_yyyy() As DateTime

        Dim MyDate As DateTime = DateTime.Now

        MyDate = Convert.ToDateTime(MyDate.ToString())
        Dim DateTimeStr = MyDate.ToString("MM-dd-yyyy HH:mm:ss")

        Dim enUS As New CultureInfo("en-US", True)

        Dim dateTimeFromString As DateTime = DateTime.ParseExact(DateTimeStr, "MM-dd-yyyy HH:mm:ss", enUS)

        Return dateTimeFromString

    End Function

    'Makes sure it is converted to a string in the DB context as that is the SP signature for a date
    Public Shared Function Date_yyyy_MM_dd_HH_m_ss(ByRef dDate As DateTime) As String

        Dim DateTimeStr As DateTime = Convert.ToDateTime(dDate.ToString())
        Date_yyyy_MM_dd_HH_m_ss = DateTimeStr.ToString("yyyy-MM-dd HH:mm:ss")

    End Function

    'Makes sure it is converted to a string in the DB context as that is the SP signature for a date
    Public Shared Function Date_yyyy_MM_dd(ByRef dDate As DateTime) As String

        Dim DateTimeStr As DateTime = Convert.ToDateTime(dDate.ToShortDateString().ToString())

        Return DateTimeStr.ToString("yyyy-MM-dd")

    End Function

    'Makes sure it is converted to a string in the DB context as that is the SP signature for a date
    Public Shared Function DateMM_dd_yyyy(ByRef dDate As DateTime) As String

        Dim DateTimeStr As DateTime = Convert.ToDateTime(dDate.ToString())
        Return DateTimeStr.ToString("MM-dd-yyyy")

    End Function


    'Makes sure it is converted to a string in the DB context as that is the SP signature for a date
    'Call with this dd_MM_yy 12_07_10
    Public Shared Function Date_dd_MM_yy(ByRef dDate As DateTime) As String

        Dim DateTimeStr As DateTime = Convert.ToDateTime(dDate.ToString())
        Return DateTimeStr.ToString("dd-MM-yy")

    End Function

    'Returns in US format based against the current culture
    Public Shared Function Date_dd__MM__yyyy(ByRef dDate As DateTime) As String

        Dim MyDate1 As DateTime = DateTime.Parse(dDate.ToString(), CultureInfo.CurrentCulture.DateTimeFormat)

        Return MyDate1.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)

    End Function

    'Returns a date as MONTH/DAY/YEAR with no spaces or forward slashes
    Public Shared Function DateMMddyyyy(ByRef dDate As DateTime) As String

        Dim MyDate1 As DateTime = DateTime.Parse(dDate.ToString(), CultureInfo.CurrentCulture.DateTimeFormat)

        Return MyDate1.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture).Replace("/", "").Replace("-", "")

    End Function

    'Returns a date as MONTH/DAY/YEAR with no spaces or forward slashes or dashes
    Public Shared Function Date_d_MMM_yyyy(ByRef dDate As DateTime) As String

        Dim MyDate1 As DateTime = DateTime.Parse(dDate.ToString(), CultureInfo.CurrentCulture.DateTimeFormat)

        Return MyDate1.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture).Replace("/", "").Replace("-", "")

    End Function


    'Always returns either a null replaced value or the original value. Turns DBNulll to Null too!
    Public Shared Function FixNullNothing(ByRef o As Object) As Object

        If IsDBNull(o) Or IsNothing(o) Then
            Return ""
        Else
            Return o
        End If

    End Function

    'Always returns a string which can be zero length. In future may always be the same a FixNullNothing
    Public Shared Function BetterToString(ByRef s As String) As String
        If s Is Nothing Then
            Return String.Empty
        Else
            Return s
        End If
    End Function

    'http://java.sun.com/docs/books/tutorial/extra/generics/methods.html
    Public Shared Function GetValue(Of T)(ByVal value As Object) As T
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return Nothing
        End If

        Try
            Return DirectCast(value, T)
        Catch ex As Exception
            clsError.FormatErrorText(ex, "")
            Return Nothing
        End Try
    End Function
#Region "Mathematics"

    ' Paramaters: dblOrig is the original value, 
    ' lngPlaces is the number of decimal places.
    Public Shared Function dRound(ByVal dblOrig As Double, Optional ByVal lngPlaces As Long = 0) As Double

        If dblOrig = 0 Then
            Return 0
        End If

        Return Int((Math.Abs(dblOrig) * 10 ^ lngPlaces) + 0.500001) / (10 ^ lngPlaces) * (dblOrig / Math.Abs(dblOrig))

    End Function

    'Careful if dMultiplier is negative then it moves the point downwards
    Public Shared Function CeilingMultiplier(ByVal dVal As Double, ByVal dMultiplier As Double) As Double

        Return Math.Ceiling(dVal / dMultiplier) * dMultiplier

    End Function




    Public Shared Function Path_FixTrailingSeparator(ByVal sPath As String, Optional ByVal sPathSeparator As String = "") As String
        If sPathSeparator = "" Then
            sPathSeparator = System.IO.Path.DirectorySeparatorChar.ToString
        End If

        If Right(sPath, 1) = sPathSeparator Then
            Path_FixTrailingSeparator = sPath
        Else
            Path_FixTrailingSeparator = sPath & sPathSeparator
        End If

    End Function

    ' Creates directory and returns true, or returns false if failed.
    Public Shared Function CreateDirectory(sDirName As String) As Boolean

        Try
            Directory.CreateDirectory(sDirName)
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ' Returns with either sPathAndFileName if sPathAndFileName + sExtension doesn't exist, or returns
    ' filenames PathAndFileName + PathAndFileName(n) where n = 1, 2, 3...
    ' - returns PathAndFileName(1)/(2)/(3)... if PathAndFileName exists
    ' sExtension has the extension and is appended to sPathAndFileName e.g. ".pdf"
    ' Can log old file name from sPathAndFileName if file already exists so at least you 
    ' know what has happened to the file.
    Public Shared Function Find_Unique_FileName(sPathAndFileName As String, sExtention As String) As String

        Try
            Dim i As Int32 = 1

            If Dir(sPathAndFileName & sExtention) = "" Then Return sPathAndFileName

            Do
                If Dir(sPathAndFileName & CStr(i) & sExtention) = "" Then
                    Return sPathAndFileName & CStr(i)
                End If
                i = i + 1
            Loop

        Catch ex As Exception

            Return ""

        End Try

    End Function

    ' Called before SendKeys to allow MDI to activate any screen change etc
    Public Shared Sub ResponsiveSleep(ByRef iMilliSeconds As Integer)
        ' Sleeps for roughly iMilliSeconds milliseconds whilst still allowing user to interract with things.
        '
        ' We have to use this because when you send input to SQL Server using SendKeys, you must give it time to
        ' realise that it must now respond to a new screen. You cannot just give an Application.DoEvent, you have
        ' to actually do a Thread.Sleep. However, it appears that the SendKeys can interfere with an actual .Sleep
        ' so you have to give it the odd Application.DoEvents as well to try and get it to work.
        '
        ' So ultimately what happens is that you give the SQL Server/GUI program between 0 and 500 milliseconds
        ' to consider itself; and it appears to work; but we eventually subject it to too much rushing to SendKeys
        ' so we alternate the action to avoid this happening.

        Dim k As Integer

        For k = 1 To iMilliSeconds / 500
            Threading.Thread.Sleep(500)
            Application.DoEvents()
        Next k

    End Sub

#End Region

#Region "Decimal Separate Functions"


    Public Shared Function NumberDecimalSeparatorEnsured(ByVal value As String) As String
        Dim currentculture As CultureInfo = New System.Globalization.CultureInfo(CultureInfo.CurrentCulture.Name, False)
        If currentculture.NumberFormat.NumberDecimalSeparator = "," Then
            Return value.Replace("."c, ","c)
        Else
            Return value.Replace(","c, "."c)
        End If


    End Function

    Public Shared Function NumberDecimalSeparatorEnsuredOLD(ByVal value As String) As String
        If My.Computer.Info.InstalledUICulture.NumberFormat.NumberDecimalSeparator = "," Then
            Return value.Replace("."c, ","c)
        Else
            Return value.Replace(","c, "."c)
        End If
    End Function


#End Region


#Region "Date Parse"
    ''' <summary>
    ''' Converts a date specified in the d/M/yyyy (dmy) format into a proper DateTime object. Seperator default ='/'
    ''' </summary>
    ''' <param name="s">The date string to analyse.</param>
    Private Shared Function GetDateTimeFromDMYString(s As String, Optional Seperator As Char = "/"c) As DateTime
        Dim elements As String() = s.Split(Seperator)
        Return New DateTime(Int32.Parse(elements(2)), Int32.Parse(elements(1)), Int32.Parse(elements(0)))
    End Function
#End Region

#Region "Bit Flag"

    Public Function BitSet(Number As Long, Bit As Long) As Long

        If Bit = 31 Then
            Number = Number Or &H80000000L
        Else
            Number = Number Or 2 ^ Bit
        End If

        BitSet = Number

    End Function

    Public Function BitIsSet(Number As Long, Bit As Long) As Boolean

        BitIsSet = False

        If Bit = 31 Then
            If Number And &H80000000L Then BitIsSet = True
        Else
            If Number And 2 ^ Bit Then BitIsSet = True
        End If

    End Function


#End Region

#Region "Removes White Spaces In Array"
    Public Shared Function RemoveEmptyStringInArray(ByRef OrigArray() As String) As String()
        ' REMOVES EMPTY “WHITE SPACE” ITEMS AND CREATES A NEW ARRAY

        ' Loop through the source array
        Dim NewCollection As New Collection   'Change the type to whatever you want.
        Dim NewArray As String() = New String(-1) {}

        For index As Integer = 0 To OrigArray.Length - 1 Step +1

            If OrigArray(index).Trim <> "" Then

                ReDim Preserve NewArray(NewArray.Length)
                NewArray(NewArray.Length - 1) = OrigArray(index)

            End If
        Next index


        Return NewArray


    End Function
#End Region

#Region "Remove Any Duplicated Strings In An Array Of Strings"

    Public Shared Function DistinctStringInArray(ByRef OrigArray() As String) As String()

        'see url below: I change the collection type because
        'http://www.vbforums.com/showthread.php?p=4282113#post4282113
        ' Loop through the source array
        Dim NewCollection As New Collection   'Change the type to whatever you want.
        Dim NewArray As String() = New String(0) {}

        Dim i As Integer
        Dim arrayListOfUniqueValues As New ArrayList()

        For i = 0 To OrigArray.Length - 1   ' Loop through the source array
            If Not arrayListOfUniqueValues.Contains(OrigArray(i)) Then       ' Check to see if array already contains current array value
                arrayListOfUniqueValues.Add(OrigArray(i))             ' Add to array list if this value is unique
            End If
        Next i

        ' Loop through each value in the unique ArrayList and add to array
        ReDim NewArray(0 To arrayListOfUniqueValues.Count - 1)

        For i = 0 To arrayListOfUniqueValues.Count - 1
            NewArray(i) = CStr(arrayListOfUniqueValues(i))
        Next i

        Return NewArray


    End Function

    Public Shared Sub MarkDuplicatesInArrray(ByVal sOrigArray() As String, ByRef bMarkDuplicates() As Boolean)

        Dim i As Integer
        ' Keys of a Dictionary compare case-sensitively, unlike those of a Collection.
        Dim colMatch As New Collections.Generic.Dictionary(Of String, String)
        ReDim bMarkDuplicates(0 To sOrigArray.Length - 1)

        ' Loop through the source array
        For i = 0 To sOrigArray.Length - 1
            Try
                colMatch.Add(sOrigArray(i), sOrigArray(i))
                bMarkDuplicates(i) = False
            Catch
                bMarkDuplicates(i) = True
            End Try
        Next i

    End Sub

    Public Shared Sub MarkUniqueInArrray(ByVal sOrigArray() As String, ByRef bMarkUnique() As Boolean)

        Dim i As Integer
        Dim colMatch As New Collections.Generic.Dictionary(Of String, String)
        ReDim bMarkUnique(0 To sOrigArray.Length - 1)

        ' Loop through the source array
        For i = 0 To sOrigArray.Length - 1
            Try
                colMatch.Add(sOrigArray(i), sOrigArray(i))
                bMarkUnique(i) = True
            Catch
                bMarkUnique(i) = False
            End Try
        Next i

    End Sub

#End Region

#Region "Methods Relating To Printing"

    '    to call: --->>> System.Text.Encoding.ASCII.GetBytes(str)
    Shared Function GetBytes(ByVal str As String) As Byte()
        Return Encoding.ASCII.GetBytes(str)
    End Function

    Public Shared Property DefaultPrinterName() As String

        Get

            Dim g As New System.Drawing.Printing.PrinterSettings
            Return g.PrinterName

        End Get

        Set(value As String)
            Shell(String.Format("rundll32 printui.dll,PrintUIEntry /y /n ""{0}""", Replace(value, """", "")))
        End Set
    End Property

#End Region

#Region "Normally Apply To Characters From LDAP Lookup That VB Code Might Corrupt"
    Public Shared Function EscapeADO(ByVal vstrRawFilter As String) As String
        Dim vstrResult As New StringBuilder

        For Each c As Char In vstrRawFilter
            Select Case c
                Case "["c
                    vstrResult.Append("[[]")
                Case "]"c
                    vstrResult.Append("[]]")
                Case "'"c
                    vstrResult.Append("''")
                Case "*"c
                    vstrResult.Append("[*]")
                Case "%"c
                    vstrResult.Append("[%]")
                Case Else
                    vstrResult.Append(c)
            End Select
        Next

        Return vstrResult.ToString()
    End Function
#End Region
End Class
