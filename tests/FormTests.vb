''' <summary>
''' Tests of frmMain's serial-port controls and startup state. Most tests show a form on the test
''' thread through ShowForm and press its buttons with PerformClick, so each handler runs at once
''' and its effects can be asserted straight away. The startup test instead runs the program's real
''' entry point on its own STA thread and reads the form through Invoke. Several tests need
''' DevicePort to exist, and the port-switching test needs at least two ports to choose from.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub StartShowsPortsAndBaudRatesWithDisconnectDisabled()
        Dim program As New Thread(Sub() GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        program.SetApartmentState(ApartmentState.STA)
        program.Start()
        ' Invoke needs the form's window handle, so the test waits until the handle exists before
        ' it makes any call.
        Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of frmMain)().Any(Function(f) f.IsHandleCreated)))
        Dim form As frmMain = Application.OpenForms.OfType(Of frmMain)().First()
        Dim title As String = Nothing, bauds As Object() = Nothing, baud As String = Nothing
        Dim ports As Object() = Nothing, port As String = Nothing, disconnect As Boolean = True
        ' The form's controls belong to the program's thread, so they are read there; closing the
        ' form lets the entry point return, and Join then confirms it.
        form.Invoke(New MethodInvoker(Sub()
                                          title = form.Text
                                          bauds = form.cmbBaud.Items.Cast(Of Object)().ToArray()
                                          baud = form.cmbBaud.Text
                                          ports = form.cmbPort.Items.Cast(Of Object)().ToArray()
                                          port = form.cmbPort.Text
                                          disconnect = form.btnDisconnect.Enabled
                                          form.Close()
                                      End Sub))
        Assert.True(program.Join(20000))
        Assert.Equal("FENNEREN Timing", title)
        Assert.Equal(New Object() {9600, 19200, 38400, 57600, 115200}, bauds)
        Assert.Equal("9600", baud)
        ' Both lists are sorted first, so only the set of ports must match, not the order in the
        ' combo box.
        Assert.Equal(SerialPort.GetPortNames().OrderBy(Function(p) p), ports.Cast(Of String)().OrderBy(Function(p) p))
        Assert.Contains(DevicePort, ports)
        Assert.Equal(ports(0), port)
        Assert.False(disconnect)
    End Sub

    <Fact>
    Public Sub ConnectOpensThePortAtTheChosenBaudRateAndDisconnectClosesIt()
        Using form As frmMain = ShowForm()
            form.cmbPort.SelectedItem = DevicePort
            form.cmbBaud.SelectedItem = 38400
            form.btnConnect.PerformClick()
            Assert.True(form.SerialPort1.IsOpen)
            Assert.Equal(DevicePort, form.SerialPort1.PortName)
            Assert.Equal(38400, form.SerialPort1.BaudRate)
            Assert.False(form.btnConnect.Enabled)
            Assert.True(form.btnDisconnect.Enabled)

            form.btnDisconnect.PerformClick()
            Assert.False(form.SerialPort1.IsOpen)
            Assert.True(form.btnConnect.Enabled)
            Assert.False(form.btnDisconnect.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectToAPortThatIsNotThereShowsAMessageAndLeavesThePortClosed()
        ' The timer runs on this thread's message loop, which the modal message box keeps pumping;
        ' each tick closes every open form except the main form and records that one was shown.
        Using form As frmMain = ShowForm(), answer As New Windows.Forms.Timer With {.Interval = 100}
            Dim shown As Boolean = False
            AddHandler answer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToArray()
                                            shown = True
                                            box.Close()
                                        Next
                                    End Sub
            answer.Start()
            ' This port name is not expected to exist, so opening it fails.
            form.cmbPort.Text = "/dev/ttyUSB9"
            ' Cancel, in another test, may have left a quit message that would close the box at once.
            Application.DoEvents()
            form.btnConnect.PerformClick()
            Assert.True(shown)
            Assert.False(form.SerialPort1.IsOpen)
            Assert.True(form.btnConnect.Enabled)
            Assert.False(form.btnDisconnect.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingPortAndBaudWhileClosedSetsThem()
        Using form As frmMain = ShowForm()
            ' Picks an index other than the current one, so that the selection really changes.
            Dim other As Integer = If(form.cmbPort.SelectedIndex = 0, 1, 0)
            form.cmbPort.SelectedIndex = other
            Assert.Equal(form.cmbPort.Items(other), form.SerialPort1.PortName)
            form.cmbBaud.SelectedItem = 115200
            Assert.Equal(115200, form.SerialPort1.BaudRate)
        End Using
    End Sub

    <Fact>
    Public Sub CancelClosesThePort()
        Using form As frmMain = ShowForm()
            form.cmbPort.SelectedItem = DevicePort
            form.btnConnect.PerformClick()
            Assert.True(form.SerialPort1.IsOpen)
            form.btnCancel.PerformClick()
            Assert.False(form.SerialPort1.IsOpen)
        End Using
    End Sub
End Class
