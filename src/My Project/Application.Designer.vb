Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PG_Auto_Clicker.Form4
        End Sub
    End Class
End Namespace
