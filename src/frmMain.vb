' A serial timing feed is read line by line, and each recognised "#PL" message is turned into a
' row in the RealTime table. The data received handler (and ReceivedText, which parses the same
' way) takes a three-character code, a car number between square brackets and a time around the
' first decimal point. For each message it looks up the newest event date and derives a run number
' from RealTimeTimes. Each database helper opens, uses and disposes its own MySQL connection, and
' shows MySqlException errors in a message box. Only the "CR " code writes the run number back, so
' every split of one run shares a number until the finish advances it.
Imports System.IO.Ports
Imports MySql.Data.MySqlClient

Public Class frmMain

    ''' <summary>
    ''' Its signature matches ReceivedText, so Me.Invoke can re-run that method on the UI thread.
    ''' </summary>
    Delegate Sub SetTextCallback(ByVal [text] As String)

    ''' <summary>
    ''' Port names are captured once at load, so ports attached later appear only after the form
    ''' restarts.
    ''' </summary>
    Private myPort As Array
    Dim MysqlConn As MySqlConnection

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myPort = IO.Ports.SerialPort.GetPortNames()
        cmbBaud.Items.Add(9600)
        cmbBaud.Items.Add(19200)
        cmbBaud.Items.Add(38400)
        cmbBaud.Items.Add(57600)
        cmbBaud.Items.Add(115200)
        Dim i As Integer
        ' UBound of an empty array is -1, so with no ports the loop does not run and cmbPort stays
        ' blank.
        For i = 0 To UBound(myPort)
            cmbPort.Items.Add(myPort(i))
        Next
        If cmbPort.Items.Count > 0 Then cmbPort.Text = cmbPort.Items.Item(0)
        ' The baud list is always filled above, so index 0 (9600) is always a valid default.
        cmbBaud.Text = cmbBaud.Items.Item(0)
        btnDisconnect.Enabled = False
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        Try
            SerialPort1.PortName = cmbPort.Text
            ' Text is implicitly converted to an integer here; a non-numeric entry throws inside
            ' the Try and the port stays closed.
            SerialPort1.BaudRate = cmbBaud.Text
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.DataBits = 8
            SerialPort1.Open()
        Catch ex As Exception
            MessageBox.Show("Cannot open port: " & ex.Message)
            Exit Sub
        End Try
        btnConnect.Enabled = False
        btnDisconnect.Enabled = True

    End Sub

    Private Sub btnDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisconnect.Click
        SerialPort1.Close()
        btnConnect.Enabled = True
        btnDisconnect.Enabled = False
    End Sub

    ''' <summary>
    ''' SerialPort raises this event on a secondary thread, so every database call below runs off
    ''' the UI thread.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived

        ' ReadLine blocks until the port's NewLine sequence arrives, so one call yields exactly
        ' one message.
        Dim CarString As String = SerialPort1.ReadLine()

        '--------------------------------------------------------------------
        If CarString.StartsWith("#PL") Then

            Dim EventDate As String = GetEventDate()
            ' The code sits at 0-based indexes 4 to 6; in "#PL CI1 [42]" it is "CI1". The code "CR
            ' " includes a trailing space.
            Dim strId As String = CarString.Substring(4, 3)
            Dim CarNo As String
            Dim length As Integer

            If strId = "CI1" Then
                ' InStr is 1-based but Substring is 0-based, so CarStart already points just past
                ' "[". In "#PL CI1 [42]", InStr gives 9 and 12, length is 12-9-1 = 2 and
                ' Substring(9, 2) is "42". The line must contain "[" before "]".
                Dim CarStart As Integer = InStr(CarString, "[")
                Dim CarEnd As Integer = InStr(CarString, "]")
                length = CarEnd - CarStart - 1
                CarNo = CarString.Substring(CarStart, length)

                Dim RunNo As String = GetRunNum(CarNo, EventDate)

                Dim Dec As Integer = InStr(CarString, ".")

                ' Dec-5 as a 0-based start is four characters before the first "." (if "." is
                ' 0-based index 20, Dec is 21 and the start is 16). The ten characters are four
                ' before the dot, the dot and five after, so the line needs that many around it.
                Dim rstring As String = CarString.Substring(Dec - 5, 10)

                ' Trimming removes the padding the fixed ten-character window picks up, e.g. "
                ' 12.345   " becomes "12.345".
                Dim tString As String = LTrim(RTrim(rstring))

                WriteToDataBase(CarNo, "1", tString, RunNo, EventDate)

            ElseIf strId = "CI2" Then
                Dim CarStart As Integer = InStr(CarString, "[")
                Dim CarEnd As Integer = InStr(CarString, "]")
                length = CarEnd - CarStart - 1
                CarNo = CarString.Substring(CarStart, length)

                Dim RunNo As String = GetRunNum(CarNo, EventDate)

                Dim Dec As Integer = InStr(CarString, ".")

                Dim rstring As String = CarString.Substring(Dec - 5, 10)

                Dim tString As String = LTrim(RTrim(rstring))

                WriteToDataBase(CarNo, "2", tString, RunNo, EventDate)

            ElseIf strId = "CR " Then
                Dim CarStart As Integer = InStr(CarString, "[")
                Dim CarEnd As Integer = InStr(CarString, "]")
                length = CarEnd - CarStart - 1
                CarNo = CarString.Substring(CarStart, length)

                Dim RunNo As String = GetRunNum(CarNo, EventDate)

                Dim Dec As Integer = InStr(CarString, ".")

                Dim rstring As String = CarString.Substring(Dec - 5, 10)

                Dim tString As String = LTrim(RTrim(rstring))

                ' The third split number marks this message as the finish of the run.
                WriteToDataBase(CarNo, "3", tString, RunNo, EventDate)
                ' Writing the run number back after the insert moves the car's counter on, so the
                ' next message for this car gets the following number.
                WriteBackRunNo(RunNo, EventDate, CarNo)

            End If
        End If
        '----------------------------------

    End Sub

    Public Function GetEventDate() As String
        Dim cmd As MySqlCommand
        Dim EventDay As DateTime
        Dim conn As New MySqlConnection
        cmd = New MySqlCommand
        conn.ConnectionString = "server=db.example;user id=<db-user>;password=<db-password>;database=registration"
        Try
            ' The event is the EventDetails row with the highest ed_ID; older events are ignored.
            cmd.CommandText = "SELECT ed_EventDate FROM EventDetails ORDER BY ed_ID DESC Limit 1"
            cmd.Connection = conn
            conn.Open()
            Dim dateString As String = CStr(cmd.ExecuteScalar())
            EventDay = DateTime.Parse(dateString)
            ' Reformatted as yyyy-MM-dd so that the string matches what later queries compare
            ' against t_EventDate and rt_EventDate. If an exception is caught, the function
            ' returns Nothing.
            GetEventDate = EventDay.ToString("yyyy-MM-dd")
            conn.Close()
        Catch ex As MySqlException
            MessageBox.Show("Cannot connect to database: " & ex.Message)
        Catch ex As ArgumentNullException
            ' DateTime.Parse throws ArgumentNullException when given a null string, and that
            ' exception is caught here.
            MessageBox.Show("No event date in EventDetails: " & ex.Message)
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the car's stored t_RunComplete for this event date and returns it plus one as a
    ''' string. A stored 3 gives "4". After a MySqlException the function returns Nothing.
    ''' </summary>
    Public Function GetRunNum(ByVal compNo As String, ByVal EventDate As String) As String
        Dim cmd As MySqlCommand
        Dim conn As New MySqlConnection
        cmd = New MySqlCommand
        conn.ConnectionString = "server=db.example;user id=<db-user>;password=<db-password>;database=registration"
        Try
            With cmd
                .CommandText = "SELECT t_RunComplete FROM RealTimeTimes WHERE t_RunningNumber = @compNo AND t_EventDate = @EventDate"
                .Parameters.AddWithValue("@compNo", compNo)
                .Parameters.AddWithValue("@EventDate", EventDate)
            End With
            cmd.Connection = conn
            conn.Open()
            GetRunNum = CStr(cmd.ExecuteScalar())
            ' CDbl requires the stored value to be numeric; only MySqlException is caught, so a
            ' conversion error leaves this method.
            GetRunNum = CStr(CDbl(GetRunNum) + 1)
            conn.Close()
        Catch ex As MySqlException
            MessageBox.Show("Cannot connect to database: " & ex.Message)
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Splits 1 and 2 of a run read the same stored value, so they get the same number as the
    ''' finish. If t_RunComplete is 3, all three messages get "4"; after the finish 4 is stored and
    ''' the next run's splits get "5".
    ''' </summary>
    Private Sub WriteBackRunNo(ByVal RunNo As String, ByVal EventDate As String, ByVal CompNo As String)
        Dim cmd As MySqlCommand
        Dim conn As New MySqlConnection
        cmd = New MySqlCommand
        conn.ConnectionString = "server=db.example;user id=<db-user>;password=<db-password>;database=registration"
        Try
            With cmd
                ' This UPDATE creates no row, so a car with no RealTimeTimes row for the date is
                ' left unchanged.
                .CommandText = "UPDATE RealTimeTimes SET t_RunComplete = @RunNo WHERE t_EventDate = @EventDate AND t_RunningNumber = @CompNo"
                .Parameters.AddWithValue("@RunNo", RunNo)
                .Parameters.AddWithValue("@EventDate", EventDate)
                .Parameters.AddWithValue("@CompNo", CompNo)
            End With
            cmd.Connection = conn
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As MySqlException
            MessageBox.Show("Cannot connect to database: " & ex.Message)
        Finally
            conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row per split message, and every value is passed as a string parameter.
    ''' </summary>
    Private Sub WriteToDataBase(ByVal CarNumber As String, ByVal split As String, ByVal SplitTime As String, ByVal RunNo As String, ByVal EventDate As String)
        Dim cmd As MySqlCommand
        Dim conn As New MySqlConnection
        cmd = New MySqlCommand
        conn.ConnectionString = "server=db.example;user id=<db-user>;password=<db-password>;database=registration"
        Try
            With cmd
                .CommandText = "INSERT INTO RealTime (rt_CarNumber, rt_split, rt_SplitTime, rt_RunNo, rt_EventDate) VALUES (@CarNumber, @split, @SplitTime, @RunNo, @EventDate)"
                .Parameters.AddWithValue("@CarNumber", CarNumber)
                .Parameters.AddWithValue("@split", split)
                .Parameters.AddWithValue("@SplitTime", SplitTime)
                .Parameters.AddWithValue("@RunNo", RunNo)
                .Parameters.AddWithValue("@EventDate", EventDate)
            End With
            cmd.Connection = conn
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As MySqlException
            MessageBox.Show("Cannot connect to database: " & ex.Message)
        Finally
            conn.Dispose()
        End Try
    End Sub

    Private Sub ReceivedText(ByVal [text] As String)
        Dim CarString As String = text
        ' The check uses rtbReceived, but the call is marshalled through the form itself; both
        ' belong to the UI thread.
        If Me.rtbReceived.InvokeRequired Then
            Dim x As New SetTextCallback(AddressOf ReceivedText)
            ' Me.Invoke blocks until the UI-thread call of this same method finishes, and that
            ' call takes the Else branch.
            Me.Invoke(x, New Object() {(text)})

        Else

            '--------------------------------------------------------------------
            If CarString.StartsWith("#PL") Then

                Dim EventDate As String = GetEventDate()
                Dim strId As String = CarString.Substring(4, 3)
                Dim CarNo As String
                Dim length As Integer

                If strId = "CI1" Then
                    Dim CarStart As Integer = InStr(CarString, "[")
                    Dim CarEnd As Integer = InStr(CarString, "]")
                    length = CarEnd - CarStart - 1
                    CarNo = CarString.Substring(CarStart, length)

                    Dim RunNo As String = GetRunNum(CarNo, EventDate)

                    Dim Dec As Integer = InStr(CarString, ".")

                    Dim rstring As String = CarString.Substring(Dec - 5, 10)

                    Dim tString As String = LTrim(RTrim(rstring))

                    WriteToDataBase(CarNo, "1", tString, RunNo, EventDate)

                ElseIf strId = "CI2" Then
                    Dim CarStart As Integer = InStr(CarString, "[")
                    Dim CarEnd As Integer = InStr(CarString, "]")
                    length = CarEnd - CarStart - 1
                    CarNo = CarString.Substring(CarStart, length)

                    Dim RunNo As String = GetRunNum(CarNo, EventDate)

                    Dim Dec As Integer = InStr(CarString, ".")

                    Dim rstring As String = CarString.Substring(Dec - 5, 10)

                    Dim tString As String = LTrim(RTrim(rstring))

                    WriteToDataBase(CarNo, "2", tString, RunNo, EventDate)

                ElseIf strId = "CR " Then
                    Dim CarStart As Integer = InStr(CarString, "[")
                    Dim CarEnd As Integer = InStr(CarString, "]")
                    length = CarEnd - CarStart - 1
                    CarNo = CarString.Substring(CarStart, length)

                    Dim RunNo As String = GetRunNum(CarNo, EventDate)

                    Dim Dec As Integer = InStr(CarString, ".")

                    Dim rstring As String = CarString.Substring(Dec - 5, 10)

                    Dim tString As String = LTrim(RTrim(rstring))

                    WriteToDataBase(CarNo, "3", tString, RunNo, EventDate)
                    WriteBackRunNo(RunNo, EventDate, CarNo)

                End If
            End If
            '----------------------------------

        End If
    End Sub

    Private Sub cmbPort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPort.SelectedIndexChanged
        ' The setting is applied only while the port is closed; btnConnect sets the port name
        ' again before it opens the port.
        If SerialPort1.IsOpen = False Then
            SerialPort1.PortName = cmbPort.Text
        Else
            MsgBox("Valid only if port is Closed", MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub cmbBaud_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBaud.SelectedIndexChanged
        ' Items are added as integers, so a selected value always converts to a valid BaudRate.
        If SerialPort1.IsOpen = False Then
            SerialPort1.BaudRate = cmbBaud.Text
        Else
            MsgBox("Valid only if port is Closed", MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The port is closed before exit so the port is released and no further DataReceived
        ' events run during shutdown.
        SerialPort1.Close()
        btnConnect.Enabled = True
        btnDisconnect.Enabled = False
        Application.Exit()
    End Sub
End Class
