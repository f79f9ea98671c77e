<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class UserDGV
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.btnExportToExcel = New System.Windows.Forms.Button
        Me.lblExportProgress = New System.Windows.Forms.Label
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.Anchor = CType(15, System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(600, 170)
        '
        'btnExportToExcel
        '
        Me.btnExportToExcel.Anchor = CType(6, System.Windows.Forms.AnchorStyles)
        Me.btnExportToExcel.Location = New System.Drawing.Point(0, 175)
        Me.btnExportToExcel.Name = "btnExportToExcel"
        Me.btnExportToExcel.Size = New System.Drawing.Size(120, 23)
        Me.btnExportToExcel.Text = "Export to Excel"
        '
        'lblExportProgress
        '
        Me.lblExportProgress.Anchor = CType(6, System.Windows.Forms.AnchorStyles)
        Me.lblExportProgress.AutoSize = True
        Me.lblExportProgress.Location = New System.Drawing.Point(130, 180)
        Me.lblExportProgress.Name = "lblExportProgress"
        '
        'UserDGV
        '
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.btnExportToExcel)
        Me.Controls.Add(Me.lblExportProgress)
        Me.Name = "UserDGV"
        Me.Size = New System.Drawing.Size(600, 200)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents btnExportToExcel As System.Windows.Forms.Button
    Friend WithEvents lblExportProgress As System.Windows.Forms.Label

End Class
