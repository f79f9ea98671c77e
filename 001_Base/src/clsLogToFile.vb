' Appends entries to a plain-text log kept in the current user's application data folder.
' WriteToErrorLog opens the file for each entry, writes a block laid out by its Title value and
' closes it again. It reports failure by returning False instead of throwing.
' Get_LogPathAndFileName supplies the path. The StartProg block gets its memory figures through
' FormatBytes and its assembly list through Get_Loaded_Assemblies.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports System.Reflection

<System.CLSCompliant(True)> _
Public Module clsLogToFile 'Write to log file b/c cannot write to System Log (top)
    ''' <summary>
    ''' iTitle picks the layout. SingleLineOnly writes sMsg exactly as given, with no label, date or
    ''' separator, apart from the blank line added after every entry.
    ''' </summary>
    Public Function WriteToErrorLog(Optional ByVal iTitle As Title = Title.Exception, _
                                    Optional ByVal sMsg As String = "", Optional ByVal stkTrace As String = "") As Boolean
        ' Declared outside the Try so the Catch can close the file if writing fails part-way.
        Dim fsHandle As System.IO.FileStream = Nothing
        Try
            'open/create a new log file for writing (appends each new record)
            Dim sPathName As String = Get_LogPathAndFileName()

            'Open or create the file for writing
            Dim newFile As New System.IO.FileStream(sPathName, _
               IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
            ' Opening with OpenOrCreate and closing at once only makes sure the file exists; the
            ' entry itself goes through the Append stream below.
            Dim newFileW As New System.IO.StreamWriter(newFile)
            newFileW.Close()
            newFile.Close()
            ' Append starts writing at the end so earlier entries are kept, and it allows only
            ' Write access, which is why this stream is opened differently from the first.
            fsHandle = New System.IO.FileStream(sPathName, System.IO.FileMode.Append, System.IO.FileAccess.Write)
            Dim srHandle As New System.IO.StreamWriter(fsHandle) 'this code will hold the file open - will only close when log is closed

            ' The "u" pattern gives a fixed-width, sortable date and time, so entries line up in
            ' time order.
            Dim sDateFormat As String = "u"
            Select Case iTitle
                Case Title.StartProg
                    srHandle.Write("==========================================================================================" & vbNewLine)
                    srHandle.Write(My.Application.Info.AssemblyName & " ~ Ver." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & vbNewLine)
                    srHandle.Write("Log Type: Start Program" & vbNewLine)
                    srHandle.Write("User Name: " & clsUtil.GetUserName() & vbNewLine)
                    srHandle.Write("Machine Name: " & clsUtil.GetMachineName() & vbNewLine)
                    srHandle.Write("OS Name: " & My.Computer.Info.OSFullName & ". OS Version: " & My.Computer.Info.OSVersion & ". " & Environment.OSVersion.ServicePack & ". OS Platform: " & If(Environment.Is64BitOperatingSystem, "64", "32") & "-bit" & vbNewLine)
                    ' The memory figures are unsigned; CLng turns them into Long for FormatBytes,
                    ' and the free amount is shown before the total.
                    srHandle.Write("Physical Memory: " & FormatBytes(CLng(My.Computer.Info.AvailablePhysicalMemory)) & " / " & FormatBytes(CLng(My.Computer.Info.TotalPhysicalMemory)) & " (Free / Total). " & _
                                   "Virtual Memory:    " & FormatBytes(CLng(My.Computer.Info.AvailableVirtualMemory)) & " / " & FormatBytes(CLng(My.Computer.Info.TotalVirtualMemory)) & " (Free / Total)" & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    srHandle.Write(Get_Loaded_Assemblies())
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    srHandle.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.SingleLineOnly
                    srHandle.Write(sMsg)
                Case Title.Exception
                    srHandle.Write("Log Type: Exception" & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    If stkTrace <> String.Empty Then srHandle.Write("StackTrace: " & stkTrace & vbNewLine)
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    srHandle.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.Info
                    srHandle.Write("Log Type: Info" & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    srHandle.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.Warn
                    srHandle.Write("Log Type: Warn" & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    srHandle.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.Trace
                    srHandle.Write("Log Type: Trace" & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    srHandle.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                ' These four share one layout with the enum member's name as the label, so
                ' Title.RunTime writes "Log Type: RunTime" and renaming a member changes the log
                ' text.
                Case Title.Common_Error, Title.RunTime, Title.DEBUG_LOG, Title.SYSTEM_ERROR_LOG
                    srHandle.Write("Log Type: " & iTitle.ToString & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    If stkTrace <> String.Empty Then srHandle.Write("StackTrace: " & stkTrace & vbNewLine)
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    srHandle.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.EndProg
                    srHandle.Write("Log Type: End" & vbNewLine)
                    If sMsg <> String.Empty Then srHandle.Write("Message: " & sMsg & vbNewLine)
                    srHandle.Write("Date/Time: " & DateTime.Now().ToString(sDateFormat) & vbNewLine)
                    ' EndProg closes with the same double line that opens a StartProg block, which
                    ' brackets one run of the program.
                    srHandle.Write("==========================================================================================" & vbNewLine)
            End Select
            srHandle.Write(vbNewLine)

            'remove the lock
            srHandle.Close()
            fsHandle.Close()

            Return True

        Catch ex As Exception
            ' A failed entry still releases the file, so later entries can open it.
            If fsHandle IsNot Nothing Then fsHandle.Close()
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Builds the path under the per-user application data folder, creating the folder first so the
    ''' caller can open the file without checking. The file name is the assembly name followed by "
    ''' log.txt".
    ''' </summary>
    Public Function Get_LogPathAndFileName() As String
        'Log path is the current user's application data dir.
        '.NET Framework controls exactly where it will live on this specific operating system.
        Dim sUsersApplicationDataPath As String = Application.UserAppDataPath

        If Not System.IO.Directory.Exists(sUsersApplicationDataPath) Then
            System.IO.Directory.CreateDirectory(sUsersApplicationDataPath)
        End If

        sUsersApplicationDataPath += "\" & My.Application.Info.AssemblyName & " log.txt"

        Return sUsersApplicationDataPath
    End Function

    ''' <summary>
    ''' Converts number of bytes to B, KB, MB, or GB representation
    ''' </summary>
    ''' <param name="bytes">Number of bytes</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FormatBytes(ByVal bytes As Long) As String
        ' The thresholds step by 1000 but the values divide by 1024: 999,999 bytes gives 976.56KB,
        ' while 1,000,000 bytes gives 0.95MB.
        Dim number As Double
        ' Under 1000 the raw count is returned, so 512 becomes "512B".
        If bytes < 1000 Then ' 1000 B
            Return bytes & "B"
        ElseIf bytes < 1000000 Then ' 1000000 KB
            number = bytes / 1024.0
            Return (FormatNumber(number, 2)) & "KB"
        ElseIf bytes < 1000000000 Then ' 1000000000 MB
            number = bytes / 1024.0 / 1024.0
            Return (FormatNumber(number, 2, , , )) & "MB"
        Else ' GB
            number = bytes / 1024.0 / 1024.0 / 1024.0
            Return (FormatNumber(number, 2, , , )) & "GB"
        End If
    End Function

    ''' <summary>
    ''' Orders assemblies by their full display names (name, version, culture, public key token),
    ''' using the culture-sensitive String.Compare.
    ''' </summary>
    Private Class AsmComparer
        Implements IComparer(Of [Assembly])
        Public Function Compare(ByVal x As Reflection.Assembly, ByVal y As Reflection.Assembly) As Integer Implements System.Collections.Generic.IComparer(Of System.Reflection.Assembly).Compare
            Return String.Compare(x.ToString(), y.ToString())
        End Function
    End Class  'AsmComparer

    ''' <summary>
    ''' Returns text that starts with a newline, followed by one "Loaded Assembly:" line per
    ''' assembly, sorted by name. The assembly whose file is the running executable is left out.
    ''' </summary>
    Public Function Get_Loaded_Assemblies() As String
        ' An error on any statement is passed over and the next statement runs, so one unreadable
        ' assembly does not stop the list from being returned.
        On Error Resume Next
        Dim loadedAsm As List(Of [Assembly]) = New List(Of [Assembly])()
        Dim asmList As String = vbNewLine

        ' Copied into a List so the assemblies can be sorted.
        For Each asm As [Assembly] In My.Application.Info.LoadedAssemblies
            loadedAsm.Add(asm)
        Next asm

        Dim comparer As AsmComparer = New AsmComparer()
        loadedAsm.Sort(comparer)

        For Each asm As [Assembly] In loadedAsm
            ' Both paths are upper-cased so the match ignores letter case; the empty Then branch
            ' is how the executable gets skipped.
            If asm.Location.ToUpper = Application.ExecutablePath.ToUpper Then
            Else
                asmList += "Loaded Assembly:   " & asm.ToString & vbNewLine
            End If
        Next asm
        Return asmList
    End Function

    ''' <summary>Title to use in log entry</summary>
    ''' <remarks></remarks>
    Public Enum Title
        ''' <summary>
        ''' SingleLineOnly is -1 and Exception is 0, which is the default for WriteToErrorLog's
        ''' iTitle. The rest count on from 1 (StartProg) to 9 (SYSTEM_ERROR_LOG).
        ''' </summary>
        SingleLineOnly = -1
        Exception = 0
        StartProg
        EndProg
        Warn
        Info
        Trace
        Common_Error
        RunTime
        DEBUG_LOG
        SYSTEM_ERROR_LOG
    End Enum
End Module
