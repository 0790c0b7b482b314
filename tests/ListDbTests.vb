''' <summary>
''' These tests check the message and tracer list classes against the SQL Server fixture. Each test
''' starts from a reset database holding guests 7 and 8, saves three items with known parent, date,
''' in-house, status and flag values, and expects each LoadBy filter to return exactly the IDs of
''' the matching items, in order. The Load helper builds a fresh list of the given type on the
''' fixture's connection and returns the IDs it loaded. Other tests edit, save and delete whole
''' lists by a chosen DataIOMethod, and check that failures are captioned with the Title.
''' </summary>
<Collection("SQL Server")>
Public Class ListDbTests
    Inherits CatchingTest
    Private ReadOnly db As SqlServerFixture

    Public Sub New(ByVal fixture As SqlServerFixture)
        db = fixture
        ' xUnit builds a new instance for every test while the fixture is shared across the
        ' collection, so each test resets the data first. Guests 7 and 8 supply the names and
        ' rooms that the FullName and RoomNo checks read.
        db.Reset()
        db.AddGuest(7, "Tran", "An", "101")
        db.AddGuest(8, "Le", "Mai", "202")
    End Sub

    Private Shared Function Ids(ByVal col As IEnumerable) As Integer()
        ' ID is read late-bound through Object, so this one helper serves both item types.
        Return col.Cast(Of Object).Select(Function(x) CInt(x.ID)).ToArray()
    End Function

    Private Function Messages() As Integer()
        Dim saved As New List(Of Integer)
        ' Parents 1, 2, 1 and dates March 1, 5 and 9 give each filter a known answer. Only the
        ' middle item is Read, and the last two have FlagType 1 and in-house 8.
        For Each m In {New BFOMessage With {.Parrent = 1, .NgayThang = #3/1/2026#, .InHouse = 7},
                       New BFOMessage With {.Parrent = 2, .NgayThang = #3/5/2026#, .InHouse = 8, .Status = BFOMessage.TypeStatusMessage.Read, .FlagType = 1},
                       New BFOMessage With {.Parrent = 1, .NgayThang = #3/9/2026#, .InHouse = 8, .FlagType = 1}}
            m.DBWork = db.Connection
            m.Save()
            saved.Add(m.ID)
        Next
        Return saved.ToArray()
    End Function

    Private Function Tracers() As Integer()
        Dim saved As New List(Of Integer)
        For Each t In {New BFOTracerMessage With {.Parent = 1, .NgayThang = #3/1/2026#, .InHouse = 7, .Guest = 70, .Reservation = 700},
                       New BFOTracerMessage With {.Parent = 2, .NgayThang = #3/5/2026#, .InHouse = 8, .Guest = 80, .Reservation = 800,
                            .Status = BFOMessage.TypeStatusMessage.Read, .FlagType = BFOTracerMessage.TypeTracer.AlertCheckOut},
                       New BFOTracerMessage With {.Parent = 1, .NgayThang = #3/9/2026#, .InHouse = 7, .Guest = 70, .Reservation = 800,
                            .FlagType = BFOTracerMessage.TypeTracer.AlertCheckOut}}
            t.DBWork = db.Connection
            t.Save()
            saved.Add(t.ID)
        Next
        Return saved.ToArray()
    End Function

    Private Function Load(Of T As {New, BLData60.BNHBaseDataClass})(ByVal loader As Func(Of T, Boolean)) As Integer()
        Dim col As New T With {.DBWork = db.Connection, .Title = "Lists"}
        Assert.True(loader(col))
        Return Ids(col)
    End Function

    <Fact>
    Public Sub MessageListLoads()
        Dim id = Messages()
        Dim all As New BFOColMessage With {.DBWork = db.Connection, .Title = "Lists"}
        Assert.True(all.LoadAll())
        Assert.Equal(id, Ids(all))
        ' all(1) is the second item, in-house 8, which is guest Le Mai.
        Assert.Equal("Le Mai", all(1).FullName)
        Assert.Same(db.Connection, all(1).DBWork)
        Assert.Equal("Lists", all(1).Title)
        all.LoadAll()
        ' Loading again without clearing the list appends to it, so the three rows appear twice:
        ' 6.
        Assert.Equal(6, all.Count)

        ' The range March 2 to March 8 covers only the March 5 item.
        Assert.Equal({id(1)}, Load(Function(c As BFOColMessage) c.LoadByNgayThang(#3/2/2026#, #3/8/2026#)))
        Assert.Equal({id(0), id(2)}, Load(Function(c As BFOColMessage) c.LoadByParent(1)))
        Assert.Equal({id(0), id(2)}, Load(Function(c As BFOColMessage) c.LoadByStatus(BFOMessage.TypeStatusMessage.Unread)))
        Assert.Equal({id(1), id(2)}, Load(Function(c As BFOColMessage) c.LoadByFlagType(1)))
        Assert.Equal({id(1), id(2)}, Load(Function(c As BFOColMessage) c.LoadByInHouse(8)))
    End Sub

    <Fact>
    Public Sub TracerListLoadsAndFindsChildren()
        Dim id = Tracers()
        Dim all As New BFOColTracerMessage With {.DBWork = db.Connection, .Title = "Lists"}
        Assert.True(all.LoadAll())
        Assert.Equal(id, Ids(all))
        Assert.Equal("202", all(1).RoomNo)
        Assert.Equal({id(0), id(2)}, Ids(all.FindAllChildrent(1)))

        Dim checkOut = BFOTracerMessage.TypeTracer.AlertCheckOut
        Assert.Equal({id(0), id(2)}, Load(Function(c As BFOColTracerMessage) c.LoadByParent(1)))
        Assert.Equal({id(1)}, Load(Function(c As BFOColTracerMessage) c.LoadByNgayThang(#3/2/2026#, #3/8/2026#)))
        Assert.Equal({id(1)}, Load(Function(c As BFOColTracerMessage) c.LoadByInHouse(8)))
        Assert.Equal({id(0), id(2)}, Load(Function(c As BFOColTracerMessage) c.LoadByGuest(70)))
        Assert.Equal({id(1), id(2)}, Load(Function(c As BFOColTracerMessage) c.LoadByReservation(800)))
        Assert.Equal({id(0), id(2)}, Load(Function(c As BFOColTracerMessage) c.LoadByStatus(BFOMessage.TypeStatusMessage.Unread)))
        Assert.Equal({id(1), id(2)}, Load(Function(c As BFOColTracerMessage) c.LoadByFlagType(2)))
        ' Of the two AlertCheckOut tracers, only the third is in-house 7; the second is in-house
        ' 8.
        Assert.Equal({id(2)}, Load(Function(c As BFOColTracerMessage) c.LoadByFlagType(checkOut, 7)))
    End Sub

    ''' <summary>
    ''' Save and Delete of a loaded list send each item through SQL Server by its DataIOMethod.
    ''' </summary>
    Private Sub CheckSaveAndDelete(ByVal col As Object, ByVal method As BLData60.BNHEnumData.BNHDatabeseIOMethod, ByVal table As String)
        col.DBWork = db.Connection
        col.DataIOMethod = method
        col.LoadAll()
        For Each item In col
            item.Message = "edited " & item.ID
        Next
        Assert.True(col.Save())
        ' Emptying the list before reloading it makes the check read back what the database holds,
        ' not the edited objects still in memory.
        col.RemoveAll()
        col.LoadAll()
        Assert.All(DirectCast(col, IEnumerable).Cast(Of Object), Sub(item) Assert.Equal("edited " & item.ID, item.Message))
        Assert.True(col.Delete())
        Assert.Equal(0, col.Count)
        ' A row count of 0 in the table shows that Delete reached the database for every item, not
        ' just the list.
        Assert.Equal(0, db.Count(table))
    End Sub

    <Fact>
    Public Sub MessageListSavesAndDeletesEveryItem()
        Messages()
        CheckSaveAndDelete(New BFOColMessage, BLData60.BNHEnumData.BNHDatabeseIOMethod.Sqlserver2000, "DATA_FOMessage")
    End Sub

    <Fact>
    Public Sub TracerListSavesAndDeletesEveryItem()
        Tracers()
        CheckSaveAndDelete(New BFOColTracerMessage, BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_STRING_COMMAND, "DATA_FOTracerMessage")
    End Sub

    <Fact>
    Public Sub FailuresAreShownCaptionedWithTitle()
        Using closed As New SqlConnection(db.Connection.ConnectionString)
            ' A connection that was never opened makes Load fail, and the text of its box mentions
            ' "open".
            Dim m As New BFOMessage With {.DBWork = closed, .Title = "Messages", .ID = 1}
            Assert.False(m.Load())
            ' The constructor argument replaces the table name, so LoadAll calls NOPE_Load_All, a
            ' procedure that the server does not have.
            Dim missing As New BFOColTracerMessage("NOPE") With {.DBWork = db.Connection, .Title = "Tracers"}
            Assert.False(missing.LoadAll())
            Assert.Equal({"Messages", "Tracers"}, Boxes.Captions)
            Assert.Contains("open", Boxes.Texts(0))
            Assert.StartsWith("Could not find stored procedure 'NOPE_Load_All'.", Boxes.Texts(1))
            Boxes.Texts.Clear()
        End Using
    End Sub
End Class
