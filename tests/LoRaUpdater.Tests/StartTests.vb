''' <summary>
''' Starts the program and checks the window as it first appears: title, Idle status, a port list
''' equal to SerialPort.GetPortNames with the first port chosen, and a progress bar out of 100. A
''' second test checks that a device-change message makes the window scan the ports again.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub Start_ShowsIdleAndThePortsWithTheFirstChosen()
        Using program As New ProgramUnderTest()
            Dim ports = SerialPort.GetPortNames()
            Dim combo = program.Control(Of ComboBox)("ComboBox_Port")
            Assert.Equal("LR1110 Updater", program.Form.Text)
            Assert.Equal("Idle", program.Control(Of Label)("Label_Status").Text)
            Assert.Equal(ports, program.OnUi(Function() combo.Items.Cast(Of String)().ToArray()))
            ' With no ports the combo has nothing to select, so its index is -1.
            Assert.Equal(If(ports.Length > 0, 0, -1), program.OnUi(Function() combo.SelectedIndex))
            Assert.Equal(100, program.Control(Of ProgressBar)("ProgressBar_Update").Maximum)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceChange_ScansThePortsAgain()
        Using program As New ProgramUnderTest()
            Dim combo = program.Control(Of ComboBox)("ComboBox_Port")
            Dim listed = program.OnUi(Function()
                                          ' COM99 is a name the scan will not report, so it shows
                                          ' whether the list was rebuilt rather than extended.
                                          combo.Items.Clear()
                                          combo.Items.Add("COM99")
                                          ' WM_DEVICECHANGE, which Windows sends when a device comes or goes
                                          Dim device_change = Message.Create(program.Form.Handle, &H219, IntPtr.Zero, IntPtr.Zero)
                                          ' WndProc is protected, so reflection hands it the
                                          ' message directly on the window's thread, as Windows
                                          ' would.
                                          GetType(LoRa_Updater).GetMethod("WndProc", ProgramUnderTest.PRIVATE_MEMBER).Invoke(program.Form, {device_change})
                                          Return combo.Items.Cast(Of String)().ToArray()
                                      End Function)
            Assert.Equal(SerialPort.GetPortNames(), listed)
        End Using
    End Sub
End Class
