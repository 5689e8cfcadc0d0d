Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Mach3CNCControl.MainForm
        End Sub
    End Class
End Namespace
