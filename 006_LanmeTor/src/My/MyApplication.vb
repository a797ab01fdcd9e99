Namespace My
    ' The startup form of the application framework (MyType WindowsForms): the hidden scanner
    ' form frm_main.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.LanmeTor.frm_main
        End Sub
    End Class
End Namespace
