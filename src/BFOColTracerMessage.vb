' Holds a set of tracer-message objects in a SortedList and moves them between the database and
' the screen. Each LoadBy method runs a stored procedure named from TableName plus a suffix,
' buffers the rows, turns each row into a BFOTracerMessage through GetObject, and appends it with
' Add, so successive loads accumulate until RemoveAll is called. Overloads without a Boolean flag
' use the SqlClient connection DBWork, and overloads taking IsAccess use the OleDb connection
' ACCWork. Objects built either way carry that connection and the collection's TableName,
' DataIOMethod and Title. Save and Delete hand each held object its own persistence call, and
' ShowToListView and ShowToComboBox fill controls in key order. Most methods catch errors and show
' them in a message box; functions then return False instead of throwing.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' For Each over an instance yields the stored BFOTracerMessage values. DBWork or ACCWork must be
''' set and open before any load runs.
''' </summary>
Public Class BFOColTracerMessage
    Inherits BLData60.BNHBaseDataClass
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' Maps keys to BFOTracerMessage values, kept sorted by key. Keys are Integers from Add(mObj),
    ''' caller keys from Add(mObj, Key), or IDs from Add(mObj, KeyID). All keys in one list must be
    ''' comparable with each other.
    ''' </summary>
    Private mCol As New SortedList
    Private mvarIsSaveInput As Boolean
    Public Property IsSaveInput() As Boolean
        Get
            IsSaveInput = mvarIsSaveInput
        End Get
        Set(ByVal value As Boolean)
            mvarIsSaveInput = value
        End Set
    End Property
    ''' <summary>
    ''' Copied into each object GetObject builds, but only when it is not Nothing. Otherwise the
    ''' object keeps its own default.
    ''' </summary>
    Private mvarReportFileName As String
    Public Property ReportFileName() As String
        Get
            ReportFileName = mvarReportFileName
        End Get
        Set(ByVal value As String)
            mvarReportFileName = value
        End Set
    End Property

    Private mvarTableNameInHouse As String
    Public Property TableNameInHouse() As String
        Get
            TableNameInHouse = mvarTableNameInHouse
        End Get
        Set(ByVal value As String)
            mvarTableNameInHouse = value
        End Set
    End Property

    Private mvarTableNameGuest As String
    Public Property TableNameGuest() As String
        Get
            TableNameGuest = mvarTableNameGuest
        End Get
        Set(ByVal value As String)
            mvarTableNameGuest = value
        End Set
    End Property

    Private mvarTableNameReservation As String
    Public Property TableNameReservation() As String
        Get
            TableNameReservation = mvarTableNameReservation
        End Get
        Set(ByVal value As String)
            mvarTableNameReservation = value
        End Set
    End Property

#Region "Add Object to Collection"
    ''' <summary>
    ''' Keys in one SortedList must be comparable with each other. If these Integer keys are mixed
    ''' with, for example, String keys from the Key overload, Add throws; the error is shown and the
    ''' object is not stored.
    ''' </summary>
    Public Sub Add(ByRef mObj As BFOTracerMessage)
        '-----------------------------------------
        Try
            ' The key follows the last key, so it matches the position only while nothing has
            ' been removed. With keys 0, 1 and 2, removing key 1 and adding again gives key 3,
            ' so a key freed by Remove is not handed out again.
            mCol.Add(If(mCol.Count = 0, 0, mCol.GetKey(mCol.Count - 1) + 1), mObj)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Stores under a caller-chosen key. A key already present throws ArgumentException and a
    ''' Nothing key throws ArgumentNullException. Either error is shown in a message box and the
    ''' object is left out.
    ''' </summary>
    Public Sub Add(ByRef mObj As BFOTracerMessage, ByRef Key As Object)
        '-----------------------------------------
        Try
            mCol.Add(Key, mObj)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Passing a Boolean selects this overload, which keys the object by its ID so that
    ''' Remove(mObj) can find it later. IDs share the key space with automatic keys: an object with
    ''' ID 3 cannot be added if Add(mObj) already used key 3, and the duplicate-key error is shown
    ''' instead.
    ''' </summary>
    Public Sub Add(ByRef mObj As BFOTracerMessage, ByRef KeyID As Boolean)
        '-----------------------------------------
        Try
            mCol.Add(mObj.ID, mObj)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Get Object From Row Of Table"
    ''' <summary>
    ''' The Access loaders reach this overload by passing a third argument. It builds one object
    ''' from a buffered row and binds it to the OleDb connection ACCWork. Because mObj is ByRef, the
    ''' caller's variable receives the new object.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BFOTracerMessage, ByRef mRow As Object, _
                               ByRef IsAccess As Boolean) As Boolean
        '-----------------------------------------
        Try
            ' A new instance per row means each stored entry is its own object, even when two rows
            ' hold the same values.
            mObj = New BFOTracerMessage
            'Setup the connection for object
            mObj.ACCWork = Me.ACCWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title
            ' The guard stops a Nothing ReportFileName on the collection from overwriting the
            ' object's own value.
            If ReportFileName IsNot Nothing Then
                mObj.ReportFileName = ReportFileName
            End If

            ' Columns are read by position, so each _Load procedure must return at least 23
            ' columns in this order. A shorter row throws, is reported, and the function
            ' returns False. A NULL column is passed on as 0, "" or BNH_MIN_DATE as written on each line.
            mObj.ID = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)
            mObj.Parent = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.ParentMe = IIf(Not IsDBNull(mRow(2)), mRow(2), 0)
            mObj.NgayThang = IIf(Not IsDBNull(mRow(3)), mRow(3), BNH_MIN_DATE)
            mObj.IDFrom = IIf(Not IsDBNull(mRow(4)), mRow(4), 0)
            mObj.IDTo = IIf(Not IsDBNull(mRow(5)), mRow(5), 0)
            mObj.InHouse = IIf(Not IsDBNull(mRow(6)), mRow(6), 0)
            mObj.Guest = IIf(Not IsDBNull(mRow(7)), mRow(7), 0)
            mObj.Reservation = IIf(Not IsDBNull(mRow(8)), mRow(8), 0)
            mObj.MessageSubject = IIf(Not IsDBNull(mRow(9)), mRow(9), "")
            mObj.Message = IIf(Not IsDBNull(mRow(10)), mRow(10), "")
            mObj.Comment = IIf(Not IsDBNull(mRow(11)), mRow(11), "")
            mObj.Status = IIf(Not IsDBNull(mRow(12)), mRow(12), 0)
            mObj.FlagType = IIf(Not IsDBNull(mRow(13)), mRow(13), 0)
            mObj.DateFrom = IIf(Not IsDBNull(mRow(14)), mRow(14), BNH_MIN_DATE)
            mObj.DateTo = IIf(Not IsDBNull(mRow(15)), mRow(15), BNH_MIN_DATE)
            mObj.Department = IIf(Not IsDBNull(mRow(16)), mRow(16), "")
            mObj.NguoiGui = IIf(Not IsDBNull(mRow(17)), mRow(17), "")
            mObj.NgayNhan = IIf(Not IsDBNull(mRow(18)), mRow(18), BNH_MIN_DATE)
            mObj.NguoiNhan = IIf(Not IsDBNull(mRow(19)), mRow(19), "")
            mObj.GuestName = IIf(Not IsDBNull(mRow(20)), mRow(20), "")
            mObj.FistName = IIf(Not IsDBNull(mRow(21)), mRow(21), "")
            mObj.RoomNo = IIf(Not IsDBNull(mRow(22)), mRow(22), "")

            ' Reached only when all 23 columns were read and converted. Each value is converted
            ' late-bound to its property's type, so text landing in a numeric property throws. The
            ' Catch then leaves without a Return, and False, the Boolean default, reaches the
            ' caller.
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same column mapping as the Access overload but binds the object to DBWork. Every
    ''' SqlClient loader uses this overload. When the procedures' column lists change, both mappings
    ''' must be changed together.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BFOTracerMessage, ByRef mRow As Object) As Boolean
        '-----------------------------------------
        Try
            mObj = New BFOTracerMessage
            'Setup the connection for object
            mObj.DBWork = Me.DBWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title
            If ReportFileName IsNot Nothing Then
                mObj.ReportFileName = ReportFileName
            End If

            mObj.ID = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)
            mObj.Parent = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.ParentMe = IIf(Not IsDBNull(mRow(2)), mRow(2), 0)
            mObj.NgayThang = IIf(Not IsDBNull(mRow(3)), mRow(3), BNH_MIN_DATE)
            mObj.IDFrom = IIf(Not IsDBNull(mRow(4)), mRow(4), 0)
            mObj.IDTo = IIf(Not IsDBNull(mRow(5)), mRow(5), 0)
            mObj.InHouse = IIf(Not IsDBNull(mRow(6)), mRow(6), 0)
            mObj.Guest = IIf(Not IsDBNull(mRow(7)), mRow(7), 0)
            mObj.Reservation = IIf(Not IsDBNull(mRow(8)), mRow(8), 0)
            mObj.MessageSubject = IIf(Not IsDBNull(mRow(9)), mRow(9), "")
            mObj.Message = IIf(Not IsDBNull(mRow(10)), mRow(10), "")
            mObj.Comment = IIf(Not IsDBNull(mRow(11)), mRow(11), "")
            mObj.Status = IIf(Not IsDBNull(mRow(12)), mRow(12), 0)
            mObj.FlagType = IIf(Not IsDBNull(mRow(13)), mRow(13), 0)
            mObj.DateFrom = IIf(Not IsDBNull(mRow(14)), mRow(14), BNH_MIN_DATE)
            mObj.DateTo = IIf(Not IsDBNull(mRow(15)), mRow(15), BNH_MIN_DATE)
            mObj.Department = IIf(Not IsDBNull(mRow(16)), mRow(16), "")
            mObj.NguoiGui = IIf(Not IsDBNull(mRow(17)), mRow(17), "")
            mObj.NgayNhan = IIf(Not IsDBNull(mRow(18)), mRow(18), BNH_MIN_DATE)
            mObj.NguoiNhan = IIf(Not IsDBNull(mRow(19)), mRow(19), "")
            mObj.GuestName = IIf(Not IsDBNull(mRow(20)), mRow(20), "")
            mObj.FistName = IIf(Not IsDBNull(mRow(21)), mRow(21), "")
            mObj.RoomNo = IIf(Not IsDBNull(mRow(22)), mRow(22), "")

            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#Region "Load All Object into Collection"
    ''' <summary>
    ''' Runs TableName_Load_All on DBWork; with the default constructor that is
    ''' DATA_FOTracerMessage_Load_All. ExecuteReader does not open the connection, so DBWork must
    ''' already be open or the call throws and False is returned.
    ''' </summary>
    Public Overloads Function LoadAll() As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_All"
            cm.Connection = DBWork
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            ' All rows are read and the reader is closed before any object is built. As a result
            ' no reader is left open on DBWork while GetObject and Add run.
            rows = New ArrayList
            Do While dtR.Read()
                ' Each row needs a fresh array because GetValues fills the array it is given.
                ' Reusing one array would leave every entry in rows pointing at the values of the
                ' last row.
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            ' Objects are appended after any already held, with keys continuing from the
            ' last key. Call RemoveAll first to replace the contents instead of extending
            ' them.
            For Each dataRow In rows
                ' If GetObject rejects a row, the load ends with False. Objects from earlier rows
                ' stay added, so the collection holds a partial result.
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same TableName_Load_All procedure through OleDb on ACCWork, which must already be
    ''' open. Objects are built by the Access GetObject overload and appended the same way.
    ''' </summary>
    Public Overloads Function LoadAll(ByRef IsAccess As Boolean) As Boolean
        '--------------------------------------------
        Dim cm As New OleDb.OleDbCommand
        Dim dtR As OleDb.OleDbDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_All"
            cm.Connection = ACCWork
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                ' As in the SqlClient version, a bad row stops the load, and rows already turned
                ' into objects remain in the collection.
                If Not GetObject(mObj, dataRow, True) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Filters the objects already held, without touching the database, and keeps those whose
    ''' Parent equals ParentID. Matches are re-added with fresh keys 0, 1, 2 in this collection's
    ''' key order. The result is made with the default constructor, so its TableName is
    ''' DATA_FOTracerMessage and none of this collection's other settings are set on it here.
    ''' </summary>
    Public Function FindAllChildrent(ByRef ParentID As Integer) As BFOColTracerMessage
        Try
            FindAllChildrent = New BFOColTracerMessage
            For Each Cls As BFOTracerMessage In mCol.Values
                If Cls.Parent = ParentID Then

                    FindAllChildrent.Add(Cls)
                End If
            Next

            ' If an error occurs partway through the loop, the Catch leaves without a Return. The
            ' function name still holds the collection filled so far, and that partial collection
            ' is what the caller receives.
            Return FindAllChildrent
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, _
                             MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#Region "Load By Parent"
    Public Overloads Function LoadByParent(ByRef Parent As Integer) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByParent"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarParent", Parent)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Overloads Function LoadByParent(ByRef Parent As Integer, _
                                           ByRef IsAccess As Boolean) As Boolean
        '--------------------------------------------
        Dim cm As New OleDb.OleDbCommand
        Dim dtR As OleDb.OleDbDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByParent"
            cm.Connection = ACCWork
            cm.Parameters.AddWithValue("@mvarParent", Parent)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow, True) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region


#Region "Load By NgayThang"
    Public Overloads Function LoadByNgayThang(ByRef NgayDau As Date, _
        ByRef NgayCuoi As Date) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByNgayThang"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarNgayDau", NgayDau)
            cm.Parameters.AddWithValue("@mvarNgayCuoi", NgayCuoi)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Overloads Function LoadByNgayThang(ByRef NgayDau As Date, _
        ByRef NgayCuoi As Date, _
        ByRef IsAccess As Boolean) As Boolean
        '--------------------------------------------
        Dim cm As New OleDb.OleDbCommand
        Dim dtR As OleDb.OleDbDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByNgayThang"
            cm.Connection = ACCWork
            ' OleDb binds by position, so NgayDau must stay added before NgayCuoi to line up with
            ' the procedure's parameter order.
            cm.Parameters.AddWithValue("@mvarNgayDau", NgayDau)
            cm.Parameters.AddWithValue("@mvarNgayCuoi", NgayCuoi)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow, True) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Delete Object in Collection"
    ''' <summary>
    ''' Deletes each object from storage using the call that matches its DataIOMethod: IO_PROCEDURE
    ''' objects get Delete(True) and IO_STRING_COMMAND objects get Delete(). Objects with any other
    ''' method are not deleted from storage, but RemoveAll still drops them from the collection.
    ''' </summary>
    Public Overrides Function Delete() As Boolean
        '-------------------------------
        Dim c As BFOTracerMessage
        Try
            ' The collection is cleared only after the loop, because removing entries while
            ' enumerating Values would throw. If any Delete throws, the loop stops, nothing is
            ' cleared, and False is returned.
            For Each c In mCol.Values
                If c.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_PROCEDURE _
                    Then
                    c.Delete(True)
                ElseIf c.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_STRING_COMMAND _
                    Then
                    c.Delete()
                End If
            Next
            'Refresh collection
            RemoveAll()
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Saves each object using the same DataIOMethod dispatch as Delete(); objects with another
    ''' method are skipped. The collection is left unchanged, and the first exception stops the
    ''' saves that remain.
    ''' </summary>
    Public Overrides Function Save() As Boolean
        '-------------------------------
        Dim c As BFOTracerMessage
        Try
            For Each c In mCol.Values
                If c.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_PROCEDURE _
                    Then
                    c.Save(True)
                ElseIf c.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_STRING_COMMAND _
                    Then
                    c.Save()
                End If
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Get Item of Collection"
    ''' <summary>
    ''' Looks up an entry by key. A missing key gives Nothing; a Nothing key throws, is shown in a
    ''' plain message box, and the property returns Nothing. An Integer argument binds to the
    ''' overload below instead, although both do the same key lookup.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As BFOTracerMessage
        Get
            Try
                Item = mCol.Item(vntIndexKey)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal nPos As Integer) As BFOTracerMessage
        Get
            Try
                ' SortedList's indexer looks up by key, not by position, so nPos finds the
                ' entry stored under that key. For objects added with Add(mObj) the key follows the
                ' last key, so key and position agree only until something is removed.
                ' A missing key gives Nothing.
                Item = mCol.Item(nPos)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Counts the stored entries. After a Remove, the highest key can exceed Count - 1: keys 0, 2
    ''' and 3 give a Count of 3, so looping Item(0) to Item(Count - 1) returns Nothing for key 1 and
    ''' never reaches key 3.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

#Region "Interface Implementation"
    ''' <summary>
    ''' Backs For Each over the collection, including Save(IsAccess). The collection must not change
    ''' while such a loop runs, or the SortedList enumerator throws.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumerates the values in ascending key order, which for objects added with Add(mObj)
        ' is the load order.
        GetEnumerator = mCol.Values.GetEnumerator
    End Function
#End Region

#Region "Remove Object"

    ''' <summary>
    ''' Removes the entry whose key equals the object's ID, which finds objects added with Add(mObj,
    ''' KeyID). For objects added under other keys, it removes whichever entry has a key equal to
    ''' that ID, or nothing if no key matches. This overload has no Try, so errors reach the caller.
    ''' </summary>
    Public Overloads Sub Remove(ByRef mObj As BFOTracerMessage)
        '--------------------------------------
        mCol.Remove(mObj.ID)
    End Sub
    ''' <summary>
    ''' Arguments not typed as BFOTracerMessage come here. SortedList.Remove ignores an absent key,
    ''' while a Nothing key throws and the error is shown.
    ''' </summary>
    Public Overloads Sub Remove(ByRef Key As Object)
        '--------------------------------------
        Try
            mCol.Remove(Key)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Stored procedure names start with the DATA_FOTracerMessage prefix, for example
    ''' DATA_FOTracerMessage_Load_ByGuest.
    ''' </summary>
    Sub New()
        TableName = "DATA_FOTracerMessage"
    End Sub

    ''' <summary>
    ''' The default name is set and then replaced by Table. Every TableName-based procedure name
    ''' therefore uses Table as its prefix: Table = "X" gives X_Load_All.
    ''' </summary>
    Sub New(ByVal Table As String)
        TableName = "DATA_FOTracerMessage"
        Me.TableName = Table
    End Sub

#Region "Show Collection to ListView"
    ''' <summary>
    ''' Appends rows to Lv without clearing it first. The sorter is removed so rows keep the
    ''' collection's key order instead of being re-sorted as they are added. With AddItem, an "Add
    ''' New..." row tagged ADD_NEW_ITEM goes first, shown in bold.
    ''' </summary>
    Public Function ShowToListView(ByVal Lv As Windows.Forms.ListView, _
                                Optional ByVal AddItem As Boolean = False) As Boolean
        '------------------------------------
        If Lv IsNot Nothing Then Lv.ListViewItemSorter = Nothing
        Dim j As Integer
        Dim LvItem As Windows.Forms.ListViewItem
        Dim mObj As BFOTracerMessage
        If AddItem Then
            LvItem = New Windows.Forms.ListViewItem
            LvItem.Text = "Add New..."
            LvItem.Tag = ADD_NEW_ITEM
            Lv.Items.Add(LvItem)
            'Now add the subitems
            For j = 1 To Lv.Columns.Count
                LvItem.SubItems.Add("")
            Next
            ' bold text
            LvItem.Font = New System.Drawing.Font(LvItem.Font, LvItem.Font.Style Or Drawing.FontStyle.Bold)
        End If
        For Each mObj In mCol.Values
            ' Each object adds its own row, so which values fill the columns is decided by
            ' BFOTracerMessage.ShowToListView.
            mObj.ShowToListView(Lv)
            mObj = Nothing
        Next
        ' There is no Try here, so this returns True whenever it completes, and any exception goes
        ' to the caller.
        Return True
    End Function

    ''' <summary>
    ''' Replaces the combo's items with the objects themselves, so SelectedItem gives back a
    ''' BFOTracerMessage. The combo shows each object's ToString unless DisplayMember is set.
    ''' </summary>
    Public Function ShowToComboBox(ByRef cbShow As ComboBox) As Boolean
        '------------------------------------
        Dim mObj As BFOTracerMessage
        Try
            cbShow.Items.Clear()
            For Each mObj In mCol.Values
                cbShow.Items.Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Empties only the in-memory collection and leaves storage untouched. Because the key rule
    ''' tests Count = 0, the next Add(mObj) starts again at key 0.
    ''' </summary>
    Public Sub RemoveAll()
        mCol.Clear()
    End Sub

    ''' <summary>
    ''' Passes the flag to each object's Save(IsAccess) instead of choosing by DataIOMethod as
    ''' Save() does. Objects are visited in key order through this class's enumerator, and the first
    ''' failure stops the saves that remain.
    ''' </summary>
    Public Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        '-----------------------------
        Dim mObj As BFOTracerMessage
        Try
            For Each mObj In Me
                mObj.Save(IsAccess)
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Unlike Delete(), each object is dropped from the collection right after its own Delete
    ''' returns. If the fifth of eight objects throws, the first four are gone from the collection
    ''' and the fifth to eighth remain.
    ''' </summary>
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        '-------------------------------------
        Dim mObj As BFOTracerMessage
        Try
            ' Values is copied first because each object is removed from mCol inside the loop, and
            ' enumerating a SortedList while it changes throws InvalidOperationException.
            For Each mObj In New ArrayList(mCol.Values)
                mObj.Delete(IsAccess)
                ' IndexOfValue finds the entry by its value, so this works whatever the key type.
                ' An object stored under two keys appears twice in the copy, so one entry is
                ' removed on each pass.
                mCol.RemoveAt(mCol.IndexOfValue(mObj))
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


#Region "Load By InHouse"
    Public Overloads Function LoadByInHouse(ByRef InHouse As Integer) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByInHouse"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarInHouse", InHouse)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Load By Guest"
    Public Overloads Function LoadByGuest(ByRef Guest As Integer) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByGuest"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarGuest", Guest)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Load By Reservation"
    Public Overloads Function LoadByReservation(ByRef Reservation As Integer) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByReservation"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarReservation", Reservation)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Load By Status"
    Public Overloads Function LoadByStatus(ByRef Status As BFOMessage.TypeStatusMessage _
        ) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByStatus"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarStatus", Status)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Load By FlagType"
    Public Overloads Function LoadByFlagType(ByRef FlagType As Integer) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = TableName & "_Load_ByFlagType"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarFlagType", FlagType)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other loaders, this procedure name is fixed and does not follow TableName. A
    ''' collection built with New(Table) still calls DATA_FOTracerMessage_Load_ByFlagType_InHouse.
    ''' The TypeTracer value is sent as its underlying integer together with the in-house ID.
    ''' </summary>
    Public Overloads Function LoadByFlagType(ByRef FlagType As BFOTracerMessage.TypeTracer, _
                                             ByVal nIDInHouse As Integer) As Boolean
        '--------------------------------------------
        Dim cm As New SqlClient.SqlCommand
        Dim dtR As SqlDataReader
        Dim dataRow As Object
        Dim row As Object()
        Dim rows As ArrayList
        Dim mObj As BFOTracerMessage
        Try
            cm.CommandText = "DATA_FOTracerMessage_Load_ByFlagType_InHouse"
            cm.Connection = DBWork
            cm.Parameters.AddWithValue("@mvarFlagType", FlagType)
            cm.Parameters.AddWithValue("@mvarInHouse", nIDInHouse)
            cm.CommandType = CommandType.StoredProcedure
            dtR = cm.ExecuteReader()

            rows = New ArrayList
            Do While dtR.Read()
                ReDim row(dtR.FieldCount - 1)
                dtR.GetValues(row)
                rows.Add(row)
                row = Nothing
            Loop
            dtR.Close()
            For Each dataRow In rows
                ' A row that fails to convert ends the load with False, and earlier rows stay in
                ' the collection as with the other loaders.
                If Not GetObject(mObj, dataRow) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString, Title, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

End Class
