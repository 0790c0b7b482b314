''' <summary>
''' Checks BFOMessage against the shared SQL Server fixture: save, load, delete, status updates and
''' copy. Each test builds messages bound to the fixture's connection and saves them. It then checks
''' the result by reloading the row into a fresh object or by counting rows, so the values come from
''' the database and not from the object in memory. The Collection attribute gives this class the
''' same fixture instance as TracerDbTests.
''' </summary>
<Collection("SQL Server")>
Public Class MessageDbTests
    Inherits CatchingTest
    Private ReadOnly db As SqlServerFixture

    Public Sub New(ByVal fixture As SqlServerFixture)
        db = fixture
        ' xUnit creates a new class instance for each test, so this Reset empties the shared
        ' tables before every test.
        db.Reset()
    End Sub

    Private Function NewMessage(ByVal text As String, Optional ByVal parent As Integer = 0, Optional ByVal inHouse As Integer = 0) As BFOMessage
        ' Every field gets a fixed value, so a later Load can be compared field by field.
        Return New BFOMessage With {.DBWork = db.Connection, .Title = "Messages", .Message = text, .Parrent = parent, .InHouse = inHouse,
            .NgayThang = #3/4/2026 9:05:00 AM#, .MessageFrom = "Mr Binh", .NguoiGui = "desk"}
    End Function

    Private Function Reload(ByVal id As Integer) As BFOMessage
        Dim m As New BFOMessage With {.DBWork = db.Connection, .ID = id}
        ' Load returning False would mean that no row with this ID was found, so the test fails
        ' right here.
        Assert.True(m.Load())
        Return m
    End Function

    <Fact>
    Public Sub SaveInsertsWithNewIdThenUpdates()
        Dim first = NewMessage("Call home"), second = NewMessage("Taxi")
        Assert.True(first.Save())
        Assert.True(second.Save())
        Assert.True(first.ID > 0)
        Assert.NotEqual(first.ID, second.ID)
        second.Message = "Taxi at 6"
        Assert.True(second.Save())
        ' A count of 2 after three saves shows that the second Save of an object with an ID
        ' updated its row instead of inserting a new one.
        Assert.Equal(2, db.Count("DATA_FOMessage"))
        Assert.Equal("Taxi at 6", Reload(second.ID).Message)
        Assert.Equal("Call home", Reload(first.ID).Message)
    End Sub

    <Fact>
    Public Sub LoadBringsTheGuestFromInHouse()
        db.AddGuest(7, "Tran", "An", "101")
        db.AddGuest(8, "Le", "Mai", "202")
        ' The message points at guest 8. Guest 7 and the other message are there to show that the
        ' load joins the right guest row. FullName is expected to be GuestName and FistName joined
        ' by a space.
        Dim m = NewMessage("Call home", 3, 8)
        m.Save()
        NewMessage("Other", 0, 7).Save()
        Dim loaded = Reload(m.ID)
        Assert.Equal({"Call home", "Mr Binh", "desk", "Le", "Mai", "202", "Le Mai"},
                     {loaded.Message, loaded.MessageFrom, loaded.NguoiGui, loaded.GuestName, loaded.FistName, loaded.RoomNo, loaded.FullName})
        Assert.Equal(#3/4/2026 9:05:00 AM#, loaded.NgayThang)
        Assert.Equal(3, loaded.Parrent)
        Assert.Equal(8, loaded.InHouse)
        Assert.Equal(BFOMessage.TypeStatusMessage.Unread, loaded.Status)
    End Sub

    <Fact>
    Public Sub DeleteRemovesOneAndDeleteByParentItsWholeParent()
        ' Rows a and b share parent 5, and c and d share parent 6. Deleting c leaves 3 rows.
        ' DeleteByParent on a then removes both parent-5 rows, which leaves only d.
        Dim a = NewMessage("a", 5), b = NewMessage("b", 5), c = NewMessage("c", 6), d = NewMessage("d", 6)
        For Each m In {a, b, c, d}
            m.Save()
        Next
        Assert.True(c.Delete())
        Assert.Equal(3, db.Count("DATA_FOMessage"))
        Assert.True(a.DeleteByParent())
        Assert.Equal(1, db.Count("DATA_FOMessage"))
        Assert.Equal("d", Reload(d.ID).Message)
    End Sub

    <Fact>
    Public Sub UpdateStatusAndUpdateRead()
        Dim replied = NewMessage("a"), read = NewMessage("b")
        replied.Save()
        read.Save()
        Assert.True(replied.UpdateStatus(BFOMessage.TypeStatusMessage.Reply))
        Assert.Equal("Replied", Reload(replied.ID).StatusShow)

        read.NguoiNhan = "Lan"
        Assert.True(read.UpdateRead())
        Dim loaded = Reload(read.ID)
        Assert.Equal(BFOMessage.TypeStatusMessage.Read, loaded.Status)
        Assert.Equal("Lan", loaded.NguoiNhan)
        ' UpdateRead stamps NgayNhan with the current time, so the check only allows a minute
        ' either way.
        Assert.InRange(loaded.NgayNhan, Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))
        Assert.Equal("Received at " & loaded.NgayNhan & " by Lan", loaded.StatusShow)
    End Sub

    <Fact>
    Public Sub CopyIsANewObjectAndCanBeSavedAsANewRow()
        Dim m = NewMessage("Call home")
        m.Save()
        Dim id = m.ID
        Dim c = m.Copy()
        Assert.NotSame(m, c)
        Assert.Equal(0, c.ID)
        Assert.Equal(id, m.ID)
        Assert.Equal("Call home", c.Message)

        ' The second optional argument of Copy saves the copy as a new row with its own ID. The
        ' original's ID is left as it was.
        Dim saved = m.Copy(, True)
        Assert.Equal(id, m.ID)
        Assert.NotEqual(id, saved.ID)
        Assert.Equal(2, db.Count("DATA_FOMessage"))
        Assert.Equal("Call home", Reload(saved.ID).Message)
    End Sub
End Class
