Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            MainForm = Global.JK_ImportVAT_CSV2.Form1
        End Sub
    End Class
End Namespace
