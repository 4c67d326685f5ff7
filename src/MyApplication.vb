Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Orange_Viewer.Form_viewer
        End Sub
    End Class
End Namespace
