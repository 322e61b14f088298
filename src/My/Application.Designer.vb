Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ColourManagementDemo.mainForm
        End Sub
    End Class
End Namespace
