' A plain stand-in for Outlook and Redemption, written for this project's calls. SafeMailItem.Send
' writes the message as a text file into the folder named by MAIL_OUTBOX (the temp folder by default).
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Outlook.Application")>
Public Class Application
    ' 0 (olMailItem) is the only item type written for.
    Public Function CreateItem(ByVal ItemType As Integer) As MailItem
        If ItemType <> 0 Then Throw New ArgumentException("Item type not supported: " & ItemType)
        Return New MailItem
    End Function
End Class

Public Class MailItem
    Public Property Subject As String = ""
    Public Property Body As String = ""
End Class

Namespace Global.Redemption

    <ProgId("Redemption.SafeMailItem")>
    Public Class SafeMailItem
        Public Property Item As Outlook.MailItem
        Public ReadOnly Property Recipients As New Recipients
        Public ReadOnly Property Attachments As New Attachments

        Public Property Subject As String
            Get
                Return Item.Subject
            End Get
            Set(ByVal value As String)
                Item.Subject = value
            End Set
        End Property

        Public Property Body As String
            Get
                Return Item.Body
            End Get
            Set(ByVal value As String)
                Item.Body = value
            End Set
        End Property

        Public Sub Send()
            If Recipients.Count = 0 Then Throw New InvalidOperationException("There must be at least one name in the To, Cc or Bcc box.")
            Dim sFolder As String = Environment.GetEnvironmentVariable("MAIL_OUTBOX")
            If String.IsNullOrEmpty(sFolder) Then sFolder = Path.GetTempPath()
            Dim sText As String = "To: " & Recipients.Addresses(1) & vbCrLf & "CC: " & Recipients.Addresses(2) & vbCrLf & "BCC: " & Recipients.Addresses(3) & vbCrLf &
                "Subject: " & Subject & vbCrLf & "Attachments: " & String.Join("; ", Attachments.m_lst) & vbCrLf & vbCrLf & Body
            File.WriteAllText(Path.Combine(sFolder, "Mail_" & Guid.NewGuid.ToString("N") & ".txt"), sText)
        End Sub
    End Class

    Public Class Recipients
        Private ReadOnly m_lst As New List(Of Recipient)

        Public ReadOnly Property Count As Integer
            Get
                Return m_lst.Count
            End Get
        End Property

        Public Function Add(ByVal Name As String) As Recipient
            m_lst.Add(New Recipient With {.Name = Name})
            Return m_lst(m_lst.Count - 1)
        End Function

        ' True when every recipient is an SMTP address.
        Public Function ResolveAll() As Boolean
            For Each oRecipient As Recipient In m_lst
                ' Only the shape of the name is checked, at least one character on each side of an
                ' @; unlike Outlook, no address book is consulted, so a plain display name never
                ' resolves.
                oRecipient.Resolved = oRecipient.Name Like "?*@?*"
            Next
            Return m_lst.TrueForAll(Function(r) r.Resolved)
        End Function

        Friend Function Addresses(ByVal iType As Integer) As String
            Return String.Join("; ", m_lst.Where(Function(r) r.Type = iType).Select(Function(r) r.Name))
        End Function
    End Class

    Public Class Recipient
        Public Property Name As String
        ' 1 To, 2 CC, 3 BCC.
        Public Property Type As Integer = 1
        Public Property Resolved As Boolean
    End Class

    Public Class Attachments
        Friend ReadOnly m_lst As New List(Of String)

        Public Sub Add(ByVal Source As String)
            If Not File.Exists(Source) Then Throw New FileNotFoundException("Cannot find the attachment file.", Source)
            m_lst.Add(Path.GetFullPath(Source))
        End Sub
    End Class

    <ProgId("Redemption.MAPIUtils")>
    Public Class MAPIUtils
        ' No MAPI session is held, so there is nothing to release.
        Public Sub CleanUp()
        End Sub
    End Class

End Namespace
