' The tests share one display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program through its own entry point (My.Application's Main) on a thread of its
''' own, as the program starts itself, and works its window from the test's thread.
''' </summary>
Public NotInheritable Class Program
    Implements IDisposable

    Public ReadOnly Form As LoRa_Updater
    Private ReadOnly ui_thread As Thread

    Public Sub New()
        ui_thread = New Thread(Sub() GetType(LoRa_Updater).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        ui_thread.SetApartmentState(ApartmentState.STA)
        ui_thread.IsBackground = True
        ui_thread.Start()
        Form = WaitFor(Function() Application.OpenForms.OfType(Of LoRa_Updater)().FirstOrDefault(Function(f) f.Visible))
    End Sub

    ''' <summary>Runs the action on the window's thread and waits for it.</summary>
    Public Function OnUi(Of T)(action As Func(Of T)) As T
        Return DirectCast(Form.Invoke(action), T)
    End Function

    Public Function Control(Of T As Control)(name As String) As T
        Return DirectCast(Form.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Invoke(New MethodInvoker(AddressOf Form.Close))
        ui_thread.Join(10000)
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
