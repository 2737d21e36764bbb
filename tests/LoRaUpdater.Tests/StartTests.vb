Public Class StartTests
    <Fact>
    Public Sub Start_ShowsIdleAndThePortsWithTheFirstChosen()
        Using program As New ProgramUnderTest()
            Dim ports = SerialPort.GetPortNames()
            Dim combo = program.Control(Of ComboBox)("ComboBox_Port")
            Assert.Equal("LR1110 Updater", program.Form.Text)
            Assert.Equal("Idle", program.Control(Of Label)("Label_Status").Text)
            Assert.Equal(ports, program.OnUi(Function() combo.Items.Cast(Of String)().ToArray()))
            Assert.Equal(If(ports.Length > 0, 0, -1), program.OnUi(Function() combo.SelectedIndex))
            Assert.Equal(100, program.Control(Of ProgressBar)("ProgressBar_Update").Maximum)
        End Using
    End Sub
End Class
