Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BrareRel.UtilForm
        End Sub
    End Class
End Namespace
