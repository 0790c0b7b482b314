Public Class ShowTests
    <Fact>
    Public Sub MessageShowsSixColumnRow()
        Dim m As New BFOMessage With {.NgayThang = #3/4/2026 9:05:00 AM#, .RoomNo = "101", .GuestName = "Tran", .FistName = "An", .NguoiGui = "desk"}
        Dim lv As New ListView
        For i As Integer = 1 To 6
            lv.Columns.Add("c" & i)
        Next
        Assert.True(m.ShowToListView(lv))
        Dim row As ListViewItem = lv.Items(0)
        Assert.Equal(CStr(#3/4/2026#), row.Text)
        Assert.Equal("9:5", row.SubItems(1).Text)
        Assert.Equal("101", row.SubItems(2).Text)
        Assert.Equal("Tran An", row.SubItems(3).Text)
        Assert.Equal("desk", row.SubItems(4).Text)
        Assert.Equal("Unread", row.SubItems(5).Text)
        Assert.Same(m, row.Tag)
    End Sub
End Class
