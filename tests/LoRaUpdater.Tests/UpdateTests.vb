''' <summary>
''' The Update job through the window, over a serial line made by socat: the program's end is
''' linked as COM9 in the working folder, where Mono opens a port name, and the board stand-in
''' (stubs/BoardStub) plays the board's side at the other end.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' 1000 matches the 4000-byte image used with it; the cases below pair it with 3996 bytes to
    ''' get the mismatch.
    ''' </summary>
    Const HEADER_1000_WORDS As String = "#define LR1110_FIRMWARE_IMAGE_SIZE 1000" & vbLf &
        "#define LR1110_FIRMWARE_UPDATE_TO LR1110_FIRMWARE_UPDATE_TO_TRX" & vbLf &
        "#define LR1110_FIRMWARE_VERSION 0x0307" & vbLf
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder, socat line and
    ''' program, set up in this order.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' socat joins two pseudo-terminals linked as COM9 and board; raw with echo=0 passes bytes
    ''' unaltered and sends nothing back.
    ''' </summary>
    Private ReadOnly line As Process = Start("socat", "pty,raw,echo=0,link=COM9 pty,raw,echo=0,link=board")
    Private board As Process
    Private ReadOnly program As New ProgramUnderTest()

    Public Sub New()
        ' socat makes the links on its own time, so no test starts until both exist.
        ProgramUnderTest.WaitUntil(Function() File.Exists("COM9") AndAlso File.Exists("board"))
    End Sub

    <Fact>
    Public Sub Update_WritesTheImageToTheBoard()
        Dim image(3999) As Byte
        ' Seed 7 gives the same image every run, so a failure repeats.
        Call New Random(7).NextBytes(image)
        Dim received = Path.Combine(folder, "received.bin")
        ' The stub sits beside the test assembly; the quotes keep paths with spaces whole.
        board = Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BoardStub.exe") & """ board """ & received & """")

        Press_Update(HEADER_1000_WORDS, image)

        Dim status = program.Control(Of Label)("Label_Status")
        ' Whichever comes first ends the wait: a message box (its text becomes the outcome, so an
        ' error shows in the assertion) or a status beginning with "Update".
        Dim outcome = ProgramUnderTest.WaitFor(Function() If(ProgramUnderTest.MessageBoxShown() IsNot Nothing, ProgramUnderTest.CloseMessageBox(),
                                                    If(program.OnUi(Function() status.Text).StartsWith("Update"), status.Text, Nothing)))
        Assert.Equal("Update Success", outcome)
        Assert.Equal(100, program.OnUi(Function() program.Control(Of ProgressBar)("ProgressBar_Update").Value))
        ' The stub writes what it assembled, cut to the announced size, so equality shows every
        ' byte arrived in place.
        Assert.Equal(image, File.ReadAllBytes(received))
        ' The stub exits with 0 only when every frame passed its address and CRC checks.
        Assert.True(board.WaitForExit(10000))
        Assert.Equal(0, board.ExitCode)
    End Sub

    ''' <summary>
    ''' No board stub starts in these cases, so in the last one nothing answers on COM9.
    ''' </summary>
    <Theory>
    <InlineData(HEADER_1000_WORDS, 3996, "Mismatch Header and Binary File")>
    <InlineData("#define LR1110_FIRMWARE_IMAGE_SIZE 1000" & vbLf & "#define LR1110_FIRMWARE_VERSION 0x0307" & vbLf, 4000, "Header File Format Error")>
    <InlineData("#define LR1110_FIRMWARE_IMAGE_SIZE 999" & vbLf, 3996, "Binary image Size is incorrect")>
    <InlineData(Nothing, 4000, "Please Input Header File Name")>
    <InlineData(HEADER_1000_WORDS, 4000, "Please Select RE01 COM Port and push Reset Button")>
    Public Sub Update_RefusesWhatItCannotSend(header As String, image_bytes As Integer, message As String)
        Press_Update(header, New Byte(image_bytes - 1) {})

        Assert.Equal(message, ProgramUnderTest.CloseMessageBox())
    End Sub

    ''' <summary>Writes the files, fills their boxes, chooses COM9 and presses Update.</summary>
    Private Sub Press_Update(header As String, image As Byte())
        ' Nothing leaves the header box empty, which gives the missing-header message.
        Dim header_name = ""
        If header IsNot Nothing Then
            header_name = Path.Combine(folder, "firmware.h")
            File.WriteAllText(header_name, header)
        End If
        Dim binary_name = Path.Combine(folder, "firmware.bin")
        File.WriteAllBytes(binary_name, image)
        Dim ports = program.Control(Of ComboBox)("ComboBox_Port")
        program.OnUi(Function()
                         program.Control(Of TextBox)("TextBox_header_name").Text = header_name
                         program.Control(Of TextBox)("TextBox_binary_name").Text = binary_name
                         ' Items.Add returns the new index, so COM9 is added and chosen in one
                         ' step, whatever ports the scan listed.
                         ports.SelectedIndex = ports.Items.Add("COM9")
                         Return True
                     End Function)
        program.Press("Button_Start")
    End Sub

    Private Shared Function Start(file_name As String, arguments As String) As Process
        Return Process.Start(New ProcessStartInfo(file_name, arguments) With {.UseShellExecute = False})
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        program.Dispose()
        ' board is Nothing in the refusal cases; the program is disposed first so its worker is
        ' done before the line goes.
        For Each p In {board, line}
            If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            p?.WaitForExit()
        Next
        ' Removing the links makes the next test wait for fresh ones from its own socat.
        File.Delete("COM9")
        File.Delete("board")
        Directory.Delete(folder, True)
    End Sub
End Class
