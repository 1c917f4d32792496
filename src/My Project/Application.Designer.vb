Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JK_Import_TWR_Receptury.Form1
        End Sub

    End Class

End Namespace
