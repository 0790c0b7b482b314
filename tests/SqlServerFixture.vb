''' <summary>
''' Starts the SQL Server stand-in of stubs/ on a free port with src/Schema.sql and opens the
''' connection that the tests hand to DBWork, as a caller does.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable
    ''' <summary>
    ''' The tests set this one connection as DBWork on every object they save or load.
    ''' </summary>
    Public ReadOnly Connection As SqlConnection
    Private ReadOnly mServer As Process

    Public Sub New()
        ' Binding port 0 makes the system pick a free port. The listener is stopped at once so
        ' that the server process can bind that port.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        mServer = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}/SqlServerStub.exe"" {1} ""{0}/Schema.sql""", dir, port)) With
            {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' The first line on standard output is the sign that the server is ready. End of stream
        ' means the process exited, so its error output becomes the exception message.
        If mServer.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException(mServer.StandardError.ReadToEnd())
        Connection = New SqlConnection("Data Source=127.0.0.1," & port & ";User ID=sa;Password=stub")
        Connection.Open()
    End Sub

    Public Sub Reset()
        Execute("DELETE FROM DATA_FOMessage; DELETE FROM DATA_FOTracerMessage; DELETE FROM DATA_InHouse")
    End Sub

    Public Sub AddGuest(ByVal id As Integer, ByVal name As String, ByVal first As String, ByVal room As String)
        Execute("INSERT INTO DATA_InHouse (ID, GuestName, FistName, RoomNo) VALUES (@id, @name, @first, @room)", id, name, first, room)
    End Sub

    Public Function Count(ByVal table As String) As Integer
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM " & table, Connection)
            ' ExecuteScalar returns Object, and it is converted to Integer on return.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Sub Execute(ByVal sql As String, ParamArray values() As Object)
        Using cmd As New SqlCommand(sql, Connection)
            ' Parameter names are paired with values by position. The number of parameters already
            ' added is the index of the next value: 0, 1, 2, 3. Take keeps only as many names as
            ' there are values, so Reset adds none.
            For Each name In New String() {"@id", "@name", "@first", "@room"}.Take(values.Length)
                cmd.Parameters.AddWithValue(name, values(cmd.Parameters.Count))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed before the server process is killed.
        Connection.Dispose()
        mServer.Kill()
        mServer.Dispose()
    End Sub
End Class

''' <summary>
''' Every class marked with the collection name "SQL Server" receives this one fixture instance,
''' which is created once and disposed after the last of those tests.
''' </summary>
<CollectionDefinition("SQL Server")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class
