Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            MainForm = Form1
        End Sub
    End Class
End Namespace
