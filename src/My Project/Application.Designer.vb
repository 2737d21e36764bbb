Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.LoRa_Updater.LoRa_Updater
        End Sub
    End Class
End Namespace
