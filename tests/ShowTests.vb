''' <summary>
''' Checks how BFOMessage, BFOTracerMessage and their list classes fill WinForms controls. No
''' database is used. Which fields go into the cells depends on how many columns the ListView has.
''' An optional index sets where a row is inserted, and each row's Tag holds the object it shows.
''' The lists also add a leading "Add New..." row and replace any earlier ComboBox entries.
''' </summary>
Public Class ShowTests
    Inherits CatchingTest
    ''' <summary>
    ''' Column names only set how many columns there are, and that count decides which layout the
    ''' Show methods use.
    ''' </summary>
    Private Shared Function NewView(ByVal columns As Integer) As ListView
        Dim lv As New ListView
        For i As Integer = 1 To columns
            lv.Columns.Add("c" & i)
        Next
        Return lv
    End Function

    Private Shared Function Cells(ByVal row As ListViewItem, ByVal count As Integer) As String()
        ' Reads the first count subitems of the row. Subitem 0 is the row's own text.
        Return Enumerable.Range(0, count).Select(Function(i) row.SubItems(i).Text).ToArray()
    End Function

    <Fact>
    Public Sub MessageRowsFollowTheColumnCount()
        Dim m As New BFOMessage With {.NgayThang = #3/4/2026 9:05:00 AM#, .RoomNo = "101", .GuestName = "Tran", .FistName = "An",
            .NguoiGui = "desk", .MessageFrom = "Mr Binh", .Message = "Call home"}
        Dim lv = NewView(6)
        Assert.True(m.ShowToListView(lv))
        ' With six columns the cells are the date part, the hour and minute without zero padding,
        ' the room, the guest name and first name joined, the sender, and the status text.
        Assert.Equal({CStr(#3/4/2026#), "9:5", "101", "Tran An", "desk", "Unread"}, Cells(lv.Items(0), 6))
        Assert.Same(m, lv.Items(0).Tag)

        lv = NewView(4)
        m.ShowToListView(lv)
        m.ShowToListView(lv)
        Dim read As New BFOMessage With {.NgayThang = #3/5/2026#, .MessageFrom = "Ms Ha", .Message = "Taxi",
            .Status = BFOMessage.TypeStatusMessage.Read, .NgayNhan = #3/5/2026 8:00:00 AM#, .NguoiNhan = "Lan"}
        Assert.True(read.ShowToListView(lv, 1))
        ' With four columns the cells are the full sent time, the sender, the message text and the
        ' status.
        Assert.Equal({CStr(#3/4/2026 9:05:00 AM#), "Mr Binh", "Call home", "Unread"}, Cells(lv.Items(0), 4))
        Assert.Equal({CStr(#3/5/2026#), "Ms Ha", "Taxi", "Received at " & #3/5/2026 8:00:00 AM# & " by Lan"}, Cells(lv.Items(1), 4))
        Assert.Same(read, lv.Items(1).Tag)
    End Sub

    <Fact>
    Public Sub TracerRowsFollowTheColumnCount()
        Dim t As New BFOTracerMessage With {.NgayThang = #3/4/2026 9:05:00 AM#, .DateFrom = #3/6/2026 7:00:00 AM#, .DateTo = #3/8/2026 6:30:00 PM#,
            .Department = " HK ", .NguoiGui = "desk", .MessageSubject = "Crib", .Message = "Crib for 205", .Comment = "urgent"}
        Dim lv = NewView(6)
        Assert.True(t.ShowToListView(lv))
        ' The tracer's six-column layout shows the start date, the trimmed department, the full
        ' end time, the sender, the message and the resolution state.
        Assert.Equal({CStr(#3/6/2026#), "HK", CStr(#3/8/2026 6:30:00 PM#), "desk", "Crib for 205", "Unresolved"}, Cells(lv.Items(0), 6))

        lv = NewView(4)
        t.ShowToListView(lv)
        t.ShowToListView(lv)
        Dim other As New BFOTracerMessage With {.NgayThang = #3/9/2026#, .MessageSubject = "Late", .Message = "Late check-out", .Comment = "ok"}
        ' Index 0 puts this row first and pushes the two earlier rows down.
        Assert.True(other.ShowToListView(lv, 0))
        Assert.Equal({CStr(#3/9/2026#), "Late", "Late check-out", "ok"}, Cells(lv.Items(0), 4))
        Assert.Equal({CStr(#3/4/2026 9:05:00 AM#), "Crib", "Crib for 205", "urgent"}, Cells(lv.Items(1), 4))
        Assert.Same(other, lv.Items(0).Tag)
    End Sub

    Private Shared Sub CheckListShows(ByVal col As Object, ByVal first As Object, ByVal second As Object)
        ' The second item is added first, with the larger value, yet it is expected to be listed
        ' after the first item.
        col.Add(second, 2)
        col.Add(first, 1)
        Dim lv = NewView(4)
        ' True adds the bold "Add New..." row tagged "BNH_ADDNEW" ahead of the items, which makes
        ' three rows.
        col.ShowToListView(lv, True)
        Assert.Equal(3, lv.Items.Count)
        Assert.Equal("Add New...", lv.Items(0).Text)
        Assert.Equal("BNH_ADDNEW", lv.Items(0).Tag)
        Assert.True(lv.Items(0).Font.Bold)
        Assert.Same(first, lv.Items(1).Tag)
        Assert.Same(second, lv.Items(2).Tag)

        Dim cb As New ComboBox
        cb.Items.Add("stale")
        ' The stale entry must be gone afterwards, so ShowToComboBox replaces the items instead of
        ' adding to them.
        Assert.True(col.ShowToComboBox(cb))
        Assert.Equal({first, second}, cb.Items.Cast(Of Object).ToArray())
    End Sub

    <Fact>
    Public Sub MessageListShowsAddNewRowAndItems()
        CheckListShows(New BFOColMessage, New BFOMessage With {.Message = "a"}, New BFOMessage With {.Message = "b"})
    End Sub

    <Fact>
    Public Sub TracerListShowsAddNewRowAndItems()
        CheckListShows(New BFOColTracerMessage, New BFOTracerMessage With {.Message = "a"}, New BFOTracerMessage With {.Message = "b"})
    End Sub
End Class
