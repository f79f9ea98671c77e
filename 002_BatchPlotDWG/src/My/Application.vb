Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The main window is Form1's default instance, so My.Forms.Form1 is the window on screen.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Batch_Plot_DWG.Form1
        End Sub

    End Class

End Namespace
