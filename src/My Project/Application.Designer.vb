Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.UAGTrace.Form15
        End Sub
    End Class
End Namespace
