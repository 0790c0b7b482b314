''' <summary>
''' Saves two guest messages, marks the first unread one read and lists them all, on the SQL
''' Server that the connection string on the command line names.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Using conn As New SqlConnection(args(0))
            conn.Open()
            For Each body In {"Please call the front desk", "Your taxi is at 6:00"}
                Dim m As New BFOMessage With {.DBWork = conn, .Title = "Example", .NgayThang = Date.Now,
                    .NguoiGui = "Front desk", .Message = body}
                m.Save()
            Next

            Dim unread As New BFOColMessage With {.DBWork = conn, .Title = "Example"}
            unread.LoadByStatus(BFOMessage.TypeStatusMessage.Unread)
            Dim first As BFOMessage = unread.Cast(Of BFOMessage).First()
            first.NguoiNhan = "Room 101"
            first.UpdateRead()

            Dim all As New BFOColMessage With {.DBWork = conn, .Title = "Example"}
            all.LoadAll()
            For Each m As BFOMessage In all
                Console.WriteLine("{0:yyyy-MM-dd HH:mm}  {1}: {2}  [{3}]", m.NgayThang, m.NguoiGui, m.Message, m.StatusShow)
            Next
        End Using
    End Sub
End Module
