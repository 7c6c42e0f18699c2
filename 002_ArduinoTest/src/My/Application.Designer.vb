Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Arduino_Test.Main
        End Sub
    End Class
End Namespace
