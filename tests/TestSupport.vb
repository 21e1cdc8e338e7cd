<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The timing device's stand-in (stubs/timing-device.sh) and the program's database.</summary>
Module TestSupport

    ''' <summary>The program's end of the timing device's virtual serial line.</summary>
    Public Const DevicePort As String = "/dev/ttyUSB0"
    ''' <summary>The device's end: lines written here arrive at DevicePort.</summary>
    Public Const DeviceEnd As String = "/tmp/timing-device"

    Public Function ShowForm() As frmMain
        Dim form As New frmMain()
        form.Show()
        Return form
    End Function

    Public Sub SendLines(ByVal ParamArray lines As String())
        Using device As New IO.FileStream(DeviceEnd, IO.FileMode.Open, IO.FileAccess.Write)
            Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(String.Join(vbLf, lines) & vbLf)
            device.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(20)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>Runs SQL on the program's database, the values as @p0, @p1, ...; returns the rows read.</summary>
    Public Function Sql(ByVal text As String, ByVal ParamArray values As Object()) As List(Of Object())
        Dim rows As New List(Of Object())
        Using conn As New MySqlConnection("server=db.example;user id=<db-user>;password=<db-password>;database=registration"),
              cmd As New MySqlCommand(text, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            conn.Open()
            Using reader As MySqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    Dim row(reader.FieldCount - 1) As Object
                    reader.GetValues(row)
                    rows.Add(row)
                End While
            End Using
        End Using
        Return rows
    End Function
End Module
