Namespace Global.BLData60
    ''' <summary>
    ''' Base of the data classes: the table name that every procedure name is built from, the
    ''' caption of every message box, the connections the caller opens and hands in, and the
    ''' load, save and delete members that the data classes override.
    ''' </summary>
    Public Class BNHBaseDataClass
        Private mvarTableName As String
        Private mvarTitle As String
        Private mvarDBWork As SqlClient.SqlConnection
        Private mvarACCWork As OleDb.OleDbConnection
        Private mvarDataIOMethod As BNHEnumData.BNHDatabeseIOMethod
        Public Property TableName() As String
            Get
                Return mvarTableName
            End Get
            Set(ByVal Value As String)
                mvarTableName = Value
            End Set
        End Property
        Public Property Title() As String
            Get
                Return mvarTitle
            End Get
            Set(ByVal Value As String)
                mvarTitle = Value
            End Set
        End Property
        Public Property DBWork() As SqlClient.SqlConnection
            Get
                Return mvarDBWork
            End Get
            Set(ByVal Value As SqlClient.SqlConnection)
                mvarDBWork = Value
            End Set
        End Property
        Public Property ACCWork() As OleDb.OleDbConnection
            Get
                Return mvarACCWork
            End Get
            Set(ByVal Value As OleDb.OleDbConnection)
                mvarACCWork = Value
            End Set
        End Property
        Public Property DataIOMethod() As BNHEnumData.BNHDatabeseIOMethod
            Get
                Return mvarDataIOMethod
            End Get
            Set(ByVal Value As BNHEnumData.BNHDatabeseIOMethod)
                mvarDataIOMethod = Value
            End Set
        End Property
        Public Overridable Function Load() As Boolean
            Return False
        End Function
        Public Overridable Function Load(ByRef IsAccess As Boolean) As Boolean
            Return False
        End Function
        Public Overridable Function Save() As Boolean
            Return False
        End Function
        Public Overridable Function Save(ByRef IsAccess As Boolean) As Boolean
            Return False
        End Function
        Public Overridable Function Delete() As Boolean
            Return False
        End Function
        Public Overridable Function Delete(ByRef IsAccess As Boolean) As Boolean
            Return False
        End Function
    End Class

    Public Class BNHEnumData
        ''' <summary>
        ''' How an item reaches its storage; the collections' Save and Delete pick each item's
        ''' call by it.
        ''' </summary>
        Public Enum BNHDatabeseIOMethod
            Sqlserver2000
            MSaccess
            IO_PROCEDURE
            IO_STRING_COMMAND
        End Enum
    End Class

    Public Class BNHDataLibrary
        ''' <summary>
        ''' True for a digit or a control key such as Backspace; False for any other key.
        ''' </summary>
        Public Shared Function IsNumber(ByVal e As KeyPressEventArgs) As Boolean
            Return Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar)
        End Function
    End Class
End Namespace
