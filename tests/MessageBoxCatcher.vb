<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes every message box that the code under test shows, on whatever thread, and keeps its
''' caption and text, so an error path never waits for a click.
''' </summary>
Public Class MessageBoxCatcher
    Implements IDisposable
    Public ReadOnly Captions As New List(Of String)
    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly mSeen As New HashSet(Of Form)
    Private ReadOnly mTimer As Threading.Timer

    Public Sub New()
        mTimer = New Threading.Timer(AddressOf CloseBoxes, Nothing, 20, 20)
    End Sub

    Private Sub CloseBoxes(ByVal state As Object)
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If f.GetType().Name = "MessageBoxForm" AndAlso f.IsHandleCreated AndAlso mSeen.Add(f) Then
                    f.BeginInvoke(New MethodInvoker(
                        Sub()
                            Captions.Add(f.Text)
                            Texts.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                            f.Close()
                        End Sub))
                End If
            Next
        Catch ex As InvalidOperationException
            ' The list of open forms changed while it was read; the next tick reads it again.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class

''' <summary>
''' Base of the test classes: every message box is caught, and one that a test did not take and
''' clear fails it.
''' </summary>
Public MustInherit Class CatchingTest
    Implements IDisposable
    Protected ReadOnly Boxes As New MessageBoxCatcher

    Public Sub Dispose() Implements IDisposable.Dispose
        Boxes.Dispose()
        Assert.Empty(Boxes.Texts)
    End Sub
End Class
