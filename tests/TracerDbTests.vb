''' <summary>
''' Checks BFOTracerMessage against the same shared SQL Server fixture: save, update, load with the
''' guest join, delete, delete by parent, resolution and copy. It also loads a row with NULL dates
''' inserted by hand, reading it both through the list's LoadAll and through a single Load.
''' </summary>
<Collection("SQL Server")>
Public Class TracerDbTests
    Inherits CatchingTest
    Private ReadOnly db As SqlServerFixture

    Public Sub New(ByVal fixture As SqlServerFixture)
        db = fixture
        ' Runs before every test, so each test starts with empty tables.
        db.Reset()
    End Sub

    Private Function NewTracer(ByVal text As String, Optional ByVal parent As Integer = 0) As BFOTracerMessage
        ' Every tracer points at in-house guest 7. The first test adds that guest so that the load
        ' can fill in the guest fields.
        Return New BFOTracerMessage With {.DBWork = db.Connection, .Title = "Tracers", .Message = text, .Parent = parent, .InHouse = 7,
            .NgayThang = #3/4/2026 9:05:00 AM#, .DateFrom = #3/6/2026#, .DateTo = #3/8/2026 6:30:00 PM#, .Department = "HK",
            .FlagType = BFOTracerMessage.TypeTracer.AlertCheckIn, .NguoiGui = "desk"}
    End Function

    Private Function Reload(ByVal id As Integer) As BFOTracerMessage
        Dim t As New BFOTracerMessage With {.DBWork = db.Connection, .ID = id}
        Assert.True(t.Load())
        Return t
    End Function

    <Fact>
    Public Sub SaveLoadDeleteAndDeleteByParent()
        db.AddGuest(7, "Tran", "An", "101")
        Dim a = NewTracer("Crib", 5), b = NewTracer("Taxi", 5), c = NewTracer("Late", 6)
        For Each t In {a, b, c}
            Assert.True(t.Save())
        Next
        Assert.True(a.ID > 0 AndAlso a.ID <> b.ID)
        c.Message = "Late check-out"
        Assert.True(c.Save())
        Dim loaded = Reload(c.ID)
        Assert.Equal({"Late check-out", "HK", "desk", "Tran", "An", "101"},
                     {loaded.Message, loaded.Department, loaded.NguoiGui, loaded.GuestName, loaded.FistName, loaded.RoomNo})
        Assert.Equal({#3/4/2026 9:05:00 AM#, #3/6/2026#, #3/8/2026 6:30:00 PM#}, {loaded.NgayThang, loaded.DateFrom, loaded.DateTo})
        Assert.Equal(BFOTracerMessage.TypeTracer.AlertCheckIn, loaded.FlagType)
        Assert.Equal(6, loaded.Parent)

        Assert.True(c.Delete())
        Assert.Equal(2, db.Count("DATA_FOTracerMessage"))
        ' After c is deleted, a and b (parent 5) remain. One more parent-6 row makes 3, and
        ' DeleteByParent on a removes the two parent-5 rows, leaving 1.
        NewTracer("Other", 6).Save()
        Assert.True(a.DeleteByParent())
        Assert.Equal(1, db.Count("DATA_FOTracerMessage"))
    End Sub

    <Fact>
    Public Sub RowWithNullDatesLoads()
        ' Only Parent, Message and Status are set, so every date column of this row is NULL.
        Using cmd As New SqlCommand("INSERT INTO DATA_FOTracerMessage (Parent, Message, Status) VALUES (@parent, @message, @status)", db.Connection)
            cmd.Parameters.AddWithValue("@parent", 4)
            cmd.Parameters.AddWithValue("@message", "Crib")
            cmd.Parameters.AddWithValue("@status", BFOMessage.TypeStatusMessage.Unread)
            cmd.ExecuteNonQuery()
        End Using
        Dim all As New BFOColTracerMessage With {.DBWork = db.Connection, .Title = "Tracers"}
        Assert.True(all.LoadAll())
        Dim loaded = Reload(all(0).ID)
        Assert.Equal({"Crib", "Unresolved"}, {loaded.Message, loaded.StatusShow})
        ' Each NULL date, whether read by Load or by LoadAll, is expected to come back as the same
        ' fixed base date instead of failing.
        Assert.Equal({#1/1/1900#, #1/1/1900#, #1/1/1900#}, {loaded.NgayThang, loaded.NgayNhan, all(0).NgayNhan})
    End Sub

    <Fact>
    Public Sub UpdateResolvedMarksItResolved()
        Dim t = NewTracer("Crib"), other = NewTracer("Taxi")
        t.Save()
        other.Save()
        t.NguoiNhan = "Lan"
        ' UpdateResolved saves the Read status together with the receiver. StatusShow then reads
        ' "Resolved by" and the receiver, and the other row stays "Unresolved".
        Assert.True(t.UpdateResolved())
        Dim loaded = Reload(t.ID)
        Assert.Equal(BFOMessage.TypeStatusMessage.Read, loaded.Status)
        Assert.Equal("Resolved by Lan", loaded.StatusShow)
        Assert.Equal("Unresolved", Reload(other.ID).StatusShow)
    End Sub

    <Fact>
    Public Sub CopyIsANewObjectAndCanBeSavedAsANewRow()
        Dim t = NewTracer("Crib")
        t.Save()
        Dim id = t.ID
        Dim c = t.Copy()
        Assert.NotSame(t, c)
        Assert.Equal(0, c.ID)
        Assert.Equal(id, t.ID)
        ' As with messages, True as the second argument saves the copy as a second row.
        Dim saved = t.Copy(, True)
        Assert.NotEqual(id, saved.ID)
        Assert.Equal(2, db.Count("DATA_FOTracerMessage"))
        Assert.Equal("Crib", Reload(saved.ID).Message)
    End Sub
End Class
