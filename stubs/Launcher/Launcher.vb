' Stand-in for what Windows does for the program and Mono does not: Mono never raises
' SerialPort.DataReceived. This launcher loads WindowsApplication1.exe into its own process,
' runs the program's own entry point (My.MyApplication with its frmMain), and, as Windows does,
' raises DataReceived on a worker thread on each open SerialPort of the program's open forms
' while bytes wait to be read.
Public Module Launcher

    <STAThread()>
    Public Sub Main(ByVal args As String())
        StartDataReceived()
        Assembly.Load("WindowsApplication1").EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    ''' <summary>Starts the worker thread that raises DataReceived.</summary>
    Public Sub StartDataReceived()
        Dim worker As New Thread(AddressOf RaiseDataReceived)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub RaiseDataReceived()
        Dim onDataReceived As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim chars As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {SerialData.Chars}, Nothing)
        Do
            Dim forms As Form() = Nothing
            Try
                forms = Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
                ' A form opened or closed while it was read: read again on the next pass.
            End Try
            For Each form As Form In If(forms, New Form() {})
                For Each field As FieldInfo In form.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    Dim port As SerialPort = TryCast(field.GetValue(form), SerialPort)
                    If port IsNot Nothing AndAlso port.IsOpen AndAlso port.BytesToRead > 0 Then
                        onDataReceived.Invoke(port, New Object() {chars})
                    End If
                Next
            Next
            Thread.Sleep(50)
        Loop
    End Sub
End Module
