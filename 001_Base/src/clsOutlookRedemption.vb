Imports System.Windows.Forms
Public Class clsOutlookRedemption

    ''' <summary>
    ''' Returns the exception caught rather than throwing it, so Nothing means SEND was reached
    ''' without error. Each address and attachment argument is a semicolon-separated list. A Nothing
    ''' argument makes Split throw, and that exception is returned.
    ''' </summary>
    Public Function Send_Mail(ByVal sSendToEmail As String, ByVal sCarbCopyMail As String, ByVal sBlindCarbCopy As String, ByVal sEmailSubject As String, ByVal sEmailBody As String, ByVal sAttachmentsPathAndFileNames As String) As Exception
        'Substitutes the Outlook Interop reference with a stand alone (Redemption) one

        Dim SafeMail As Object
        Dim oMail As Object

        Try
            SafeMail = CreateObject("Redemption.SafeMailItem")
            oMail = CreateObject("Outlook.Application").CreateItem(0)

            ' Recipients, attachments, subject and body are all set through the Redemption wrapper
            ' once it holds the Outlook mail item created above.
            SafeMail.ITEM = oMail

            Dim s_array_SendTo() As String
            s_array_SendTo = sSendToEmail.Split(";"c)
            For Each s As String In s_array_SendTo
                ' Empty entries from doubled or trailing semicolons are skipped. Address entries
                ' are not trimmed, so " a@b" is added with its space.
                If s <> "" Then
                    ' Redemption recipient types follow Outlook: 1 is To, 2 is CC and 3 is BCC.
                    SafeMail.Recipients.ADD(s).TYPE = 1
                End If
            Next

            Dim s_array_CarbanCopy() As String
            s_array_CarbanCopy = sCarbCopyMail.Split(";"c)
            For Each s As String In s_array_CarbanCopy
                If s <> "" Then
                    SafeMail.Recipients.ADD(s).TYPE = 2
                End If
            Next

            Dim s_array_BlindCarbanCopy() As String
            s_array_BlindCarbanCopy = sBlindCarbCopy.Split(";"c)
            For Each s As String In s_array_BlindCarbanCopy
                If s <> "" Then
                    SafeMail.Recipients.ADD(s).TYPE = 3
                End If
            Next

            Dim s_array_Attachment() As String = sAttachmentsPathAndFileNames.Split(";"c)
            For Each s As String In s_array_Attachment
                ' Whitespace-only entries are skipped, but a kept path is passed untrimmed.
                If s.Trim <> "" Then
                    SafeMail.Attachments.ADD(s)
                End If
            Next

            ' Resolves every recipient in one call, after all three lists have been added and
            ' before sending.
            SafeMail.Recipients.ResolveAll()
            SafeMail.Subject = sEmailSubject
            SafeMail.Body = sEmailBody
            SafeMail.SEND()

        Catch ex As Exception
            Return ex
        Finally
            ' Runs on success and failure alike, including after Return ex.
            CreateObject("Redemption.MAPIUtils").CleanUp()
            SafeMail = Nothing
            oMail = Nothing
        End Try

        Return Nothing
    End Function

End Class
