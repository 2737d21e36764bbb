''' <summary>
''' Checks the two browse buttons end to end: it writes a binary and a header file into a fresh
''' temporary folder, starts the program, presses each button and answers the file dialog as a user
''' would, then polls until the matching text box holds the chosen path. Both buttons show the same
''' dialog object. The header answer also returns the folder the dialog opened in, so the test
''' checks that the dialog opens where the binary was just chosen. The folder is removed in Finally,
''' even when an assertion fails.
''' </summary>
Public Class BrowseTests
    <Fact>
    Public Sub Browse_PutsTheChosenFileInItsBoxAndOpensThereNext()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim binary_name = Path.Combine(folder, "firmware.bin")
        Dim header_name = Path.Combine(folder, "firmware.h")
        File.WriteAllBytes(binary_name, {0})
        File.WriteAllText(header_name, "")
        Try
            Using program As New ProgramUnderTest()
                ' The dialog is a private property of the form; one reference serves both answers
                ' because both buttons show this same dialog.
                Dim dialog = DirectCast(GetType(LoRa_Updater).GetProperty("OpenFileDialog1", ProgramUnderTest.PRIVATE_MEMBER).GetValue(program.Form), OpenFileDialog)

                program.Press("Button_dialog_bin_name")
                Answer(program, dialog, binary_name)
                Dim binary_box = program.Control(Of TextBox)("TextBox_binary_name")
                ' Press only posts the click, so the box is polled on the window's thread until it
                ' holds the path.
                ProgramUnderTest.WaitUntil(Function() program.OnUi(Function() binary_box.Text) = binary_name)

                program.Press("Button_dialog_header_name")
                ' The dialog has already returned the binary's path, so InitialDirectory must now
                ' be the binary's folder.
                Assert.Equal(folder, Answer(program, dialog, header_name))
                Dim header_box = program.Control(Of TextBox)("TextBox_header_name")
                ProgramUnderTest.WaitUntil(Function() program.OnUi(Function() header_box.Text) = header_name)
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' Waits for the file dialog, types the file's name into it as a user does and presses its
    ''' Open button; gives the folder the dialog opened in.
    ''' </summary>
    Private Shared Function Answer(program As ProgramUnderTest, dialog As OpenFileDialog, file_name As String) As String
        ' Reads private fields declared on FileDialog by name, looking each field up again on
        ' every call.
        Dim field = Function(name As String) GetType(FileDialog).GetField(name, ProgramUnderTest.PRIVATE_MEMBER).GetValue(dialog)
        Dim form = DirectCast(field("form"), Form)
        ' Typing starts only once the dialog's form is on screen; before that its combo box and
        ' button are not being shown.
        ProgramUnderTest.WaitUntil(Function() form.Visible)
        Return program.OnUi(Function()
                                DirectCast(field("fileNameComboBox"), ComboBox).Text = file_name
                                DirectCast(field("openSaveButton"), Button).PerformClick()
                                ' Read in the same call as the click, right after Open is pressed.
                                Return dialog.InitialDirectory
                            End Function)
    End Function
End Class
