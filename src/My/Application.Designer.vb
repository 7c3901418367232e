Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.KalkulatorV1.Frm1
        End Sub
    End Class
End Namespace
