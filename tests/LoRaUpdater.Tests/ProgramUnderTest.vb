' The tests share one display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program through its own entry point (My.Application's Main) on a thread of its
''' own, as the program starts itself, and works its window from the test's thread.
''' </summary>
Public NotInheritable Class ProgramUnderTest
    Implements IDisposable

    Public Const PRIVATE_MEMBER As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    Public ReadOnly Form As LoRa_Updater
    Private ReadOnly ui_thread As Thread

    Public Sub New()
        ui_thread = New Thread(Sub() GetType(LoRa_Updater).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        ui_thread.SetApartmentState(ApartmentState.STA)
        ui_thread.IsBackground = True
        ui_thread.Start()
        Form = WaitFor(Function() OpenForms().OfType(Of LoRa_Updater)().FirstOrDefault(Function(f) f.Visible))
        ' Mono keeps one mouse-hover timer for all threads, and a window that opens under the
        ' pointer on another thread (a message box from the worker) can move that timer while
        ' this window's thread reads it. So the pointer rests in the screen's far corner.
        OnUi(Function()
                 Cursor.Position = New Drawing.Point(Screen.PrimaryScreen.Bounds.Right - 1, Screen.PrimaryScreen.Bounds.Bottom - 1)
                 Return True
             End Function)
    End Sub

    ''' <summary>Runs the function on the window's thread and gives its result.</summary>
    Public Function OnUi(Of T)(action As Func(Of T)) As T
        Dim result = Form.BeginInvoke(action)
        If Not result.AsyncWaitHandle.WaitOne(60000) Then Throw New TimeoutException("The window's thread does not answer")
        Return DirectCast(Form.EndInvoke(result), T)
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
        GetType(MessageBox).GetNestedType("MessageBoxForm", Reflection.BindingFlags.NonPublic).GetField("msgbox_text", PRIVATE_MEMBER)

    Public Shared Function MessageBoxShown() As Form
        Return OpenForms().FirstOrDefault(Function(f) MESSAGE_TEXT.DeclaringType.IsInstanceOfType(f))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The worker thread must be done with the window before it closes.
        Dim running = GetType(LoRa_Updater).GetField("update_running", PRIVATE_MEMBER)
        WaitUntil(Function() Not CBool(running.GetValue(Form)))
        Form.BeginInvoke(New MethodInvoker(AddressOf Form.Close))
        If Not ui_thread.Join(10000) Then Throw New TimeoutException("The window does not close")
    End Sub

    Private Shared Function OpenForms() As Form()
        Try
            Return Application.OpenForms.Cast(Of Form)().ToArray()
        Catch ex As InvalidOperationException ' another thread opened or closed a form meanwhile
            Return {}
        End Try
    End Function

    ''' <summary>Polls until the condition holds, for at most a minute.</summary>
    Public Shared Sub WaitUntil(condition As Func(Of Boolean))
        WaitFor(Function() If(condition(), condition, Nothing))
    End Sub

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
