' Shows the licensing form: a user code built from LicenseState values, the grace-period label,
' links to web pages, a prepared e-mail request and a check of the entered key. LicenseState
' supplies every value and routine used here, and the form keeps no state of its own. A successful
' check saves the typed key to a user setting, hides btnr on Form1 and closes the form.
Imports System.Management
Imports System.Security.Cryptography
Imports Base
Imports Microsoft.Win32


Public Class LicenseForm

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub LicenseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The user code is the result of SymmCrypto.e over hs and chi, so the e-mail and the copy
        ' tooltip both work from this box.
        txtuc.Text = LicenseState.SymmCrypto.e(LicenseState.hs, LicenseState.chi)
        Label2.Text = "There are " & LicenseState.lZileramase.ToString & " day(s) left in your grace period."

        ToolTip1.SetToolTip(Me.GroupBox2, "Several payment options available.")
        ToolTip1.SetToolTip(Me.btnBuyNow, "Several payment options available.")
        ToolTip1.SetToolTip(Me.GroupBox3, "'Create e-mail' button prepares the e-mail message with the user code to be sent to us." & vbCrLf & _
       "Alternatively, copy and paste the user code and e-mail it to us at: sales@vendor.example" & vbCrLf & _
       "You need to send us one user code for each computer where the application will run.")
        ToolTip1.SetToolTip(Me.txtuc, "To copy the code, highlight it, and press Ctrl + C or right-click the mouse button and click Copy.")
        ToolTip1.SetToolTip(Me.btnE, "'Create e-mail' button prepares the e-mail message with the user code to be sent to us." & vbCrLf & _
       "Alternatively, copy and paste the user code and e-mail it to us at: sales@vendor.example" & vbCrLf & _
       "You need to send us one user code for each computer where the application will run.")
        ToolTip1.SetToolTip(Me.GroupBox4, "Copy and paste the license key here.")

    End Sub

    Private Sub Image1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Image1.Click
        Process.Start("http://www.vendor.example")
    End Sub

    Private Sub btnBuyNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuyNow.Click
        Process.Start("http://www.vendor.example/MicroStation/BatchDGN/BatchDGN.html")
    End Sub

    Private Sub btnE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnE.Click
        ' The subject carries the assembly name and the major.minor version, for example version
        ' 3.2 gives "~ Ver.3.2". The body holds the user code, then CiteClickuri and Cind.
        clsError.OpenEmail("sales@vendor.example", "License key request, " & My.Application.Info.AssemblyName & " ~ Ver." & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString, txtuc.Text & vbCrLf & " click " & LicenseState.CiteClickuri().ToString & ", " & LicenseState.Cind())
        LicenseState.ex()
        LicenseState.preatirziu()
        ' The label is rebuilt after ex and preatirziu run, so it shows lZileramase as it stands
        ' after those calls.
        Label2.Text = "There are " & LicenseState.lZileramase.ToString & " day(s) left in your grace period."
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnv.Click

        Dim d As String

        ' A non-empty LicenseState.c is checked with chi, and the typed key is then ignored.
        ' Otherwise the text in txtl is checked with chd.
        If LicenseState.c <> "" Then
            d = LicenseState.SymmCrypto.d(LicenseState.c, LicenseState.chi)
        Else
            d = LicenseState.SymmCrypto.d(txtl.Text, LicenseState.chd)
        End If

        ' Both tests must hold, so an empty result never passes even when hs is empty.
        If d.Length > 0 And d = LicenseState.hs Then
            d = GetSetting(LicenseState.SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, LicenseState.chi), "position", "01", "")
            ' The application part of the setting name includes the major version, so a key saved
            ' under version 3 is not found under version 4. The stored value is always the txtl
            ' text, even when c was the value checked.
            SaveSetting(LicenseState.SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, LicenseState.chi), "position", "01", txtl.Text)
            MsgBox("License key validated successfully! Thank you.")
            My.Forms.Form1.btnr.Visible = False
            Me.Close()
        Else
            MsgBox("Validation failed! Please contact sales@vendor.example for help.")
        End If

    End Sub

End Class
