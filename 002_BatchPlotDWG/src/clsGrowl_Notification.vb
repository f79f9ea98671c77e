Namespace Global.Growl_Notification

    Public Enum typeOfNotification_enum
        INFO
        WARNING
        [ERROR]
    End Enum

    ''' <summary>
    ''' A small window in the lower right corner of the screen that shows a message without stopping
    ''' the caller and closes by itself after a few seconds (or, when sticky, on a click).
    ''' </summary>
    Public Class clsGrowl_Notification

        Private m_frmMessage As Form
        Private WithEvents m_tmrClose As Timer

        Public Sub ShowMessageBox(ByVal eType As typeOfNotification_enum, ByVal sMessage As String, ByVal oImage As Image, ByVal bSticky As Boolean, ByVal oOwner As Form, ByVal sTitle As String)

            ' The title falls back to the type's name when sTitle is empty, so a WARNING with no
            ' title reads "WARNING". The back colour is light steel blue for INFO, khaki for
            ' WARNING and light salmon for anything else, which here means ERROR.
            m_frmMessage = New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False, .TopMost = True, _
                                          .StartPosition = FormStartPosition.Manual, .Size = New Size(320, 110), .Owner = oOwner, _
                                          .Text = If(sTitle = "", eType.ToString, sTitle), _
                                          .BackColor = If(eType = typeOfNotification_enum.INFO, Color.LightSteelBlue, If(eType = typeOfNotification_enum.WARNING, Color.Khaki, Color.LightSalmon))}
            Dim lblMessage As New Label With {.Dock = DockStyle.Fill, .Text = sMessage, .Image = oImage, .ImageAlign = ContentAlignment.MiddleLeft}
            ' Clicking anywhere on the label closes the form. For a sticky message, that click and
            ' the window's own close button are the only ways to close it.
            AddHandler lblMessage.Click, Sub() m_frmMessage.Close()
            m_frmMessage.Controls.Add(lblMessage)

            Dim rScreen As Rectangle = Screen.PrimaryScreen.WorkingArea
            ' The form sits 10 pixels inside the lower right corner of the primary screen's
            ' working area. For example, a 1920 x 1040 working area at the origin puts it at (1920
            ' - 320 - 10, 1040 - 110 - 10) = (1590, 920).
            m_frmMessage.Location = New Point(rScreen.Right - m_frmMessage.Width - 10, rScreen.Bottom - m_frmMessage.Height - 10)
            m_frmMessage.Show()

            ' Sticky messages get no timer, so they stay open until closed by hand.
            If Not bSticky Then
                ' Setting Enabled to True starts the five-second countdown at once, and assigning
                ' the WithEvents field connects its Tick to m_tmrClose_Tick.
                m_tmrClose = New Timer With {.Interval = 5000, .Enabled = True}
            End If

        End Sub

        Private Sub m_tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrClose.Tick
            ' The timer is disposed before the form is closed, so it fires only once and closes
            ' only the form held in m_frmMessage at that moment.
            m_tmrClose.Dispose()
            m_frmMessage.Close()
        End Sub

    End Class

End Namespace
