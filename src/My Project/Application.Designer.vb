Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MelriVex.frmSLmain
        End Sub
    End Class
End Namespace
