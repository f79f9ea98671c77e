''' <summary>
''' The results grid of the batch jobs, with its export to Excel.
''' </summary>
Public Class UserDGV

    Private WithEvents m_cDGV_to_XLS As New clsDGV_to_XLS

    ''' <summary>
    ''' The export stops when the main window's exit button reads "Exit", so it reads "Stop" while
    ''' the rows are written.
    ''' </summary>
    Private Sub btnExportToExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportToExcel.Click
        Dim btnExit As Button = CType(Me.ParentForm, Form1).btnExit
        btnExit.Text = "Stop"
        Try
            m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(DataGridView1)
        Finally
            btnExit.Text = "Exit"
        End Try
    End Sub

    Private Sub m_cDGV_to_XLS_clsDGV_to_XLS_Event(ByVal Text As String) Handles m_cDGV_to_XLS.clsDGV_to_XLS_Event
        lblExportProgress.Text = Text
        lblExportProgress.Refresh()
    End Sub

End Class
