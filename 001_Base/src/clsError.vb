''' <summary>
''' Logs an exception report and, when the registry names one of two specific default mail clients,
''' offers to e-mail it. FormatErrorText builds the report, writes it through clsLogToFile, then on
''' OK passes it to OpenEmail. OpenEmail trims and percent-escapes the body and hands the mailto
''' link to the shell, which opens a draft in the registered mail handler.
''' </summary>
Public Class clsError

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
                                             ByVal hwnd As Integer, _
                                             ByVal lpOperation As String, _
                                             ByVal lpFile As String, _
                                             ByVal lpParameters As String, _
                                             ByVal lpDirectory As String, _
                                             ByVal nShowCmd As Integer) As Integer

    Private Const SW_SHOW As Short = 1

    ''' <summary>
    ''' Returns True only when the user presses Cancel; OK, or no matching mail client, yields
    ''' False.
    ''' </summary>
    Public Shared Function FormatErrorText(ByVal ex As Exception, Optional ByVal sCustomMessage As String = "") As Boolean
        Dim sBW As String = ""
        Dim sMsg As String = ""
        If sCustomMessage <> "" Then sMsg = sCustomMessage & vbCrLf

        sBW = "Type: " & ex.GetType().ToString()
        sBW = sBW & vbCrLf & "Exception Source: " & ex.Source
        sBW = sBW & vbCrLf & "Description: " & ex.ToString()
        ' The outer trace is already in ex.ToString(); this adds the nested traces.
        If ex.InnerException IsNot Nothing Then
            sBW = sBW & vbCrLf & "Inner Exception"
            sBW = sBW & vbCrLf & GetFullStackTrace(ex)
        End If
        ' Logged before any dialog, so every error is recorded.
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.Exception, sBW, "")

        '-- Check Default Mail Client on system   ------------------------------------
        Dim sMailClient As String = DefaultEmailClient()
        ' Exact match on the registry value; any other client or a failed read skips the dialog.
        If sMailClient = "Microsoft Outlook" Or _
            sMailClient = "Outlook Express" Then

            sMsg = sMsg & "Error description: " & ex.Message & vbCrLf

            sMsg = sMsg & vbCrLf & "Type: " & ex.GetType().ToString()
            sMsg = sMsg & vbCrLf & vbCrLf & "Please notify the IT department about this error."
            sMsg = sMsg & vbCrLf & "An e-mail will be automatically created."
            sMsg = sMsg & vbCrLf & vbCrLf & "(Cancel button will exit the application.)"

            If MessageBox.Show(sMsg, _
                    "Unexpected error", _
                        MessageBoxButtons.OKCancel, _
                            MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then

                ' The body is the full report sBW, not the dialog text.
                OpenEmail("support@helpdesk.example", String.Format("Unexpected error, {0} ~ Ver.{1}", My.Application.Info.AssemblyName, My.Application.Info.Version.Major.ToString() & "." & My.Application.Info.Version.Minor.ToString()), sBW)
                Return False

            Else
                Return True
            End If

        End If
    End Function

    Private Shared Function GetFullStackTrace(ByVal ex As Exception) As String
        If (ex Is Nothing) Then
            Throw New ArgumentException("ex can not be null", "ex")
        End If
        Dim sb As New System.Text.StringBuilder()
        sb.Append(ex.StackTrace)
        Dim innerEx As Exception = ex.InnerException
        Dim level As Byte = 0
        ' Total up to 50 levels of inner exceptions.
        While ((Not (innerEx) Is Nothing) _
                    AndAlso (level < 50))
            ' Inserting at 0 puts deeper traces first: ex with inner A, which has inner B, reads
            ' B, A, ex; the loop stops after 50 levels.
            sb.Insert(0, innerEx.StackTrace)
            innerEx = innerEx.InnerException
            level = (level + 1)
        End While
        Return sb.ToString()
    End Function

    Public Overloads Shared Sub OpenEmail(ByVal mail_to As String, Optional ByVal mail_subject As String = "", Optional ByVal mail_body As String = "")
        Dim sb As New System.Text.StringBuilder
        sb.Capacity = 10000
        sb.Append("mailto:" & mail_to)
        sb.Append("?subject=" & mail_subject)

        '-- Shorten very long bodies   --------------------------------------------
        If mail_body.Length > 1590 Then
            ' Example: a 2000-character body becomes its first 700 characters, a dashed line and
            ' its last 700.
            mail_body = Left(mail_body, 700) & Environment.NewLine & "------------" & Environment.NewLine & Right(mail_body, 700)
        End If

        sb.Append("&body=" & ReplaceSpecialCharacters(mail_body))

        Base.clsError.ExecuteFile(sb.ToString)
    End Sub


    Private Shared Function ReplaceSpecialCharacters(ByVal txt As String) As String

        Dim sOut As String = ""
        Dim i As Integer
        Dim c As String

        With txt
            For i = 1 To Len(txt)
                c = Mid(txt, i, 1)
                ' Control characters, characters above the tilde and the ampersand, which would
                ' start a new mailto field, are escaped; spaces pass unchanged.
                If c < " " Or _
                    c > "~" Or _
                    c = "&" Then

                    ' A carriage return (13) gives Hex "D", padded to "0D", written "%0D".
                    c = Right("00" & Hex(Asc(c)), 2)
                    sOut = sOut & "%" & c
                Else
                    sOut = sOut & c

                End If
            Next
        End With

        ReplaceSpecialCharacters = sOut
    End Function


    Private Shared Function ExecuteFile(ByVal FileName As String) As Boolean

        Dim oProcess = New Process
        With oProcess.StartInfo
            .FileName = FileName
            ' Shell execution lets the mailto link open in its registered handler.
            .UseShellExecute = True
            .RedirectStandardOutput = False
        End With
        oProcess.Start()
        ' Disposed at once; the mail client is not awaited.
        oProcess.Dispose()

    End Function

    Private Shared Function DefaultEmailClient() As String
        'Locates email client in registry

        Dim WSHShell As Object
        Dim sPath As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Clients\Mail\"

        ' A failed read leaves the result empty, so no dialog appears.
        On Error Resume Next
        WSHShell = CreateObject("WScript.Shell")
        ' The trailing backslash reads the key's default value, the default client's name.
        DefaultEmailClient = WSHShell.RegRead(sPath)

    End Function

End Class
