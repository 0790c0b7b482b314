''' <summary>
''' Runs one shared check against both message list types, which are passed as Object so every call
''' is late-bound. The list is first used by plain add and position, then filled by keyed add, and
''' then used by ID lookup, removal and insert.
''' </summary>
Public Class ListTests
    Inherits CatchingTest
    ''' <summary>
    ''' Add by count, by key and by ID, Item, Count, Remove, RemoveAll and For Each of one list.
    ''' </summary>
    Private Sub CheckListHandling(ByVal col As Object, ByVal items As Object())
        col.Title = "Front office"
        col.Add(items(0))
        col.Add(items(1))
        Assert.Same(items(1), col.Item(1))
        col.Remove(CObj(0))
        col.Add(items(2))
        Assert.Equal({items(1), items(2)}, DirectCast(col, IEnumerable).Cast(Of Object).ToArray())
        col.RemoveAll()
        Assert.Equal(0, col.Count)

        items(0).ID = 30 : items(1).ID = 10 : items(2).ID = 20
        For Each it In items
            col.Add(it, True)
        Next
        Dim twin = items(0).Copy()
        twin.ID = 10
        ' The twin has ID 10, the same as items(1). The add is refused with one message box and
        ' the count stays 3.
        col.Add(twin, True)
        Assert.Equal({"Front office"}, Boxes.Captions)
        ' The caught text is cleared so that the Assert.Empty in CatchingTest.Dispose does not
        ' fail the test.
        Boxes.Texts.Clear()
        Assert.Equal(3, col.Count)
        Assert.Equal({items(1), items(2), items(0)}, DirectCast(col, IEnumerable).Cast(Of Object).ToArray())
        Assert.Same(items(2), col.Item(20))
        Assert.Null(col.Item(99))

        col.Remove(items(1))
        col.Remove(CObj(20))
        Assert.Equal({items(0)}, DirectCast(col, IEnumerable).Cast(Of Object).ToArray())

        ' With only the ID-30 item left, this add is expected to put items(1) ahead of it.
        col.Add(items(1), 5)
        Assert.Equal({items(1), items(0)}, DirectCast(col, IEnumerable).Cast(Of Object).ToArray())
    End Sub

    <Fact>
    Public Sub MessageListHandling()
        CheckListHandling(New BFOColMessage, {New BFOMessage, New BFOMessage, New BFOMessage})
    End Sub

    <Fact>
    Public Sub TracerListHandling()
        CheckListHandling(New BFOColTracerMessage, {New BFOTracerMessage, New BFOTracerMessage, New BFOTracerMessage})
    End Sub
End Class
