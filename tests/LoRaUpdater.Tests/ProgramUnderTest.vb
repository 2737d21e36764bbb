' The tests share one display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program through its own entry point (My.Application's Main) on a thread of its
''' own, as the program starts itself, and works its window from the test's thread.
''' </summary>
Public NotInheritable Class ProgramUnderTest
    Implements IDisposable

    Const PRIVATE_FIELD As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    Public ReadOnly Form As LoRa_Updater
    Private ReadOnly ui_thread As Thread

    Public Sub New()
        ui_thread = New Thread(Sub() GetType(LoRa_Updater).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        ui_thread.SetApartmentState(ApartmentState.STA)
        ui_thread.IsBackground = True
        ui_thread.Start()
        Form = WaitFor(Function() OpenForms().OfType(Of LoRa_Updater)().FirstOrDefault(Function(f) f.Visible))
    End Sub

    ''' <summary>Runs the function on the window's thread and gives its result.</summary>
    Public Function OnUi(Of T)(action As Func(Of T)) As T
        Return DirectCast(Form.Invoke(action), T)
    End Function

    Public Function Control(Of T As Control)(name As String) As T
        Return DirectCast(Form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Presses a button as a user does; what it opens is left open.</summary>
    Public Sub Press(button_name As String)
        Form.BeginInvoke(New MethodInvoker(AddressOf Control(Of Button)(button_name).PerformClick))
    End Sub

    ''' <summary>Waits for a message box (MsgBox), closes it and gives its text.</summary>
    Public Shared Function CloseMessageBox() As String
        Dim box = WaitFor(AddressOf MessageBoxShown)
        box.Invoke(New MethodInvoker(AddressOf box.Close))
        Return CStr(MESSAGE_TEXT.GetValue(box))
    End Function

    ''' <summary>Mono shows a message box as a form that keeps its text in msgbox_text.</summary>
    Private Shared ReadOnly MESSAGE_TEXT As Reflection.FieldInfo =
        GetType(MessageBox).GetNestedType("MessageBoxForm", Reflection.BindingFlags.NonPublic).GetField("msgbox_text", PRIVATE_FIELD)

    Public Shared Function MessageBoxShown() As Form
        Return OpenForms().FirstOrDefault(Function(f) MESSAGE_TEXT.DeclaringType.IsInstanceOfType(f))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The worker thread must be done with the window before it closes.
        Dim running = GetType(LoRa_Updater).GetField("update_running", PRIVATE_FIELD)
        WaitFor(Function() If(CBool(running.GetValue(Form)), Nothing, ""))
        Form.Invoke(New MethodInvoker(AddressOf Form.Close))
        ui_thread.Join(10000)
    End Sub

    Public Shared Function OpenForms() As Form()
        Try
            Return Application.OpenForms.Cast(Of Form)().ToArray()
        Catch ex As InvalidOperationException ' another thread opened or closed a form meanwhile
            Return {}
        End Try
    End Function

    ''' <summary>Polls until the function gives something other than Nothing, for at most a minute.</summary>
    Public Shared Function WaitFor(Of T As Class)(find As Func(Of T)) As T
        Dim limit = DateTime.Now.AddMinutes(1)
        Do
            Dim found = find()
            If found IsNot Nothing Then Return found
            If DateTime.Now > limit Then Throw New TimeoutException()
            Thread.Sleep(50)
        Loop
    End Function
End Class
