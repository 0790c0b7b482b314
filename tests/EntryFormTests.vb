''' <summary>
''' A caller's entry form: public fields named as SetControlToObject reads them.
''' </summary>
Public Class EntryForm
    Inherits Form
    ''' <summary>
    ''' The fields are KeyBox rather than TextBox so that the tests can raise KeyPress and KeyDown,
    ''' which are protected members on a plain TextBox.
    ''' </summary>
    Public txtParrent, txtParentMe, txtNgayThang, txtIDFrom, txtIDTo, txtInHouse, txtGuest, txtReservation,
        txtMessageFrom, txtMessageSubject, txtMessage, txtComment, txtStatus, txtFlagType As KeyBox
    Public cmdOK, cmdCancel, cmdNone, cmdPrint As Button

    Public Sub New()
        ' Creates one control for each public field from its declared type, so every field type
        ' needs a parameterless constructor. KeyBox and Button both have one.
        For Each f In Me.GetType().GetFields()
            Dim c As Control = Activator.CreateInstance(f.FieldType)
            ' Stacks the controls 22 pixels apart by the count added so far, so the first is at 0
            ' and the third at 44.
            c.Top = Controls.Count * 22
            Controls.Add(c)
            f.SetValue(Me, c)
        Next
        Height = 500
    End Sub
End Class

Public Class KeyBox
    Inherits TextBox
    Public Function Press(ByVal c As Char) As Boolean
        Dim e As New KeyPressEventArgs(c)
        OnKeyPress(e)
        ' Handled comes back True when a KeyPress handler refused the character. The checks expect
        ' a letter to be refused in the numeric box, and a digit or Backspace to pass.
        Return e.Handled
    End Function
    Public Sub PressEnter()
        ' Raises only KeyDown with Enter and no KeyPress, so only KeyDown handlers see it. The
        ' next step then expects the focus to be on the following box.
        OnKeyDown(New KeyEventArgs(Keys.Enter))
    End Sub
End Class

Public Class EntryFormTests
    Inherits CatchingTest
    ''' <summary>
    ''' Runs the key, focus and OK checks one step a timer tick inside the form's own modal loop,
    ''' where Mono handles a Tab key as it does for a user.
    ''' </summary>
    Private Shared Sub CheckHandlers(ByVal f As EntryForm, ByVal numeric As KeyBox, ByVal nextBox As KeyBox)
        ' Each step runs on a later tick, so the form's message loop has already processed the
        ' focus and colour changes made by the step before.
        Dim steps() As Action = {
            Sub()
                Assert.True(numeric.Press("a"c))
                Assert.False(numeric.Press("7"c))
                Assert.False(numeric.Press(ChrW(8)))
                Assert.False(f.txtMessage.Press("a"c))
                f.cmdOK.Enabled = False
                f.txtMessage.Text = "  "
                Assert.False(f.cmdOK.Enabled)
                f.txtMessage.Text = "Call back"
                Assert.True(f.cmdOK.Enabled)
                numeric.Focus()
            End Sub,
            Sub()
                Assert.Equal(Color.Yellow, numeric.BackColor)
                numeric.PressEnter()
            End Sub,
            Sub()
                Assert.Same(nextBox, f.ActiveControl)
                Assert.Equal(Color.White, numeric.BackColor)
                Assert.Equal(Color.Yellow, nextBox.BackColor)
            End Sub}
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim n As Integer = 0
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Try
                                       ' After the last step, or once a step has failed, the next
                                       ' tick closes the form, and that ends ShowDialog. n counts
                                       ' the steps already run.
                                       If n = steps.Length OrElse failure IsNot Nothing Then f.Close() : Return
                                       n += 1
                                       steps(n - 1)()
                                   Catch ex As Exception
                                       ' The exception is kept instead of being thrown inside the
                                       ' Tick handler. It is rethrown on the test thread, with its
                                       ' original stack trace, after the dialog has closed.
                                       failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                                   End Try
                               End Sub
            t.Start()
            f.ShowDialog()
        End Using
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    <Fact>
    Public Sub MessageBindsToTheCallersForm()
        Using f As New EntryForm
            Dim m As New BFOMessage With {.Title = "Messages"}
            Assert.True(m.SetControlToObject(f))
            f.txtMessage.Text = "old"
            f.txtInHouse.Text = "12"
            Assert.True(m.ResetControls(f))
            Assert.Equal("0", f.txtInHouse.Text)
            Assert.Equal("", f.txtMessage.Text)
            CheckHandlers(f, f.txtStatus, f.txtFlagType)
        End Using
    End Sub

    <Fact>
    Public Sub TracerShowsAndBindsToTheCallersForm()
        Using f As New EntryForm
            Dim t As New BFOTracerMessage With {.InHouse = 5, .Message = "Taxi at 6", .Status = BFOMessage.TypeStatusMessage.Read, .NguoiNhan = "Lan"}
            Assert.True(t.SetControlToObject(f))
            Assert.True(t.ShowObject())
            Assert.Equal(Date.Today, CDate(f.txtNgayThang.Text).Date)
            Assert.Equal("5", f.txtInHouse.Text)
            Assert.Equal("Taxi at 6", f.txtMessage.Text)
            Assert.Equal("Resolved by Lan", f.txtStatus.Text)
            Assert.False(f.cmdPrint.Enabled)

            t.NgayThang = #5/6/2026 10:30:00 AM#
            t.ShowObject()
            ' A NgayThang that carries a time of day is shown as its date alone, in the current
            ' culture's short date format.
            Assert.Equal(CStr(#5/6/2026#), f.txtNgayThang.Text)

            Assert.True(t.ResetControls(f))
            Assert.Equal("0", f.txtIDFrom.Text)
            Assert.Equal("", f.txtMessage.Text)
            CheckHandlers(f, f.txtIDFrom, f.txtIDTo)
        End Using
    End Sub
End Class
