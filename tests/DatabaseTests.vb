''' <summary>
''' Tests for frmMain's database work: each test inserts rows under two event dates that only these
''' tests use, drives the form, and checks what it read or wrote through the Sql helper. xUnit
''' creates a new instance for each test and disposes it afterwards, so Dispose clears those dates
''' from all three tables after every test.
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    ' Event dates that only these tests use; their rows are removed after each test.
    Private Const EventDate As String = "2031-05-01"
    Private Const LaterDate As String = "2031-06-01"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Each string carries a table name and its date column, so one DELETE template covers all
        ' three tables.
        For Each table As String In {"EventDetails WHERE ed_EventDate", "RealTimeTimes WHERE t_EventDate", "RealTime WHERE rt_EventDate"}
            Sql("DELETE FROM " & table & " IN (@p0, @p1)", EventDate, LaterDate)
        Next
    End Sub

    <Fact>
    Public Sub GetEventDateGivesTheDateOfTheHighestId()
        ' LaterDate goes in first, so EventDate gets the higher id and the result must follow the
        ' id, not the later date.
        Sql("INSERT INTO EventDetails (ed_EventDate) VALUES (@p0), (@p1)", LaterDate, EventDate)
        Using form As New frmMain()
            Assert.Equal(EventDate, form.GetEventDate())
        End Using
    End Sub

    <Fact>
    Public Sub GetRunNumGivesTheStoredCountPlusOneForThatCarAndDate()
        ' Only car 12 on EventDate counts, with a stored 2, so the expected answer is 2 + 1 = "3".
        Sql("INSERT INTO RealTimeTimes (t_RunningNumber, t_EventDate, t_RunComplete) VALUES ('12', @p0, 2), ('12', @p1, 7), ('13', @p0, 5)", EventDate, LaterDate)
        Using form As New frmMain()
            Assert.Equal("3", form.GetRunNum("12", EventDate))
        End Using
    End Sub

    <Fact>
    Public Sub TimingLinesAreRecordedAndTheFinishWritesTheRunBack()
        Sql("INSERT INTO EventDetails (ed_EventDate) VALUES (@p0)", EventDate)
        Sql("INSERT INTO RealTimeTimes (t_RunningNumber, t_EventDate, t_RunComplete) VALUES ('12', @p0, 2)", EventDate)
        Using form As frmMain = ShowForm()
            form.cmbPort.SelectedItem = DevicePort
            form.btnConnect.PerformClick()
            Launcher.StartDataReceived()
            ' The XX line is not recorded; the three #PL lines become splits 1 to 3.
            SendLines("XX CI1 [12]    40.00000 ", "#PL CI1 [12]    45.67800 ", "#PL CI2 [12]    50.12300 ", "#PL CR  [12]   101.00100 ")
            Assert.True(WaitFor(Function() Sql("SELECT * FROM RealTimeTimes WHERE t_RunComplete = 3 AND t_EventDate = @p0", EventDate).Any()))
            form.btnDisconnect.PerformClick()
        End Using
        Dim rows = Sql("SELECT rt_CarNumber, rt_split, rt_SplitTime, rt_RunNo FROM RealTime WHERE rt_EventDate = @p0 ORDER BY rt_split", EventDate)
        ' Each row is joined as car|split|time|run, with run 3 being the stored 2 plus one.
        Assert.Equal({"12|1|45.67800|3", "12|2|50.12300|3", "12|3|101.00100|3"}, rows.Select(Function(r) String.Join("|", r)))
    End Sub
End Class
