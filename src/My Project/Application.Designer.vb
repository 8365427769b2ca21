Namespace My
    ' Names frmMain as the main form of the VB application framework (MyType WindowsForms).
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Video_Effects.frmMain
        End Sub
    End Class
End Namespace
