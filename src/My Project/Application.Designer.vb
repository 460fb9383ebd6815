Namespace My
    Partial Friend Class MyApplication
        ' The main window that My.Application opens.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Win_PingPong.Form1
        End Sub
    End Class
End Namespace
