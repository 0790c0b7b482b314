' Keeps a set of BFOMessage objects in a SortedList, fills it from stored procedures named
' TableName plus a suffix, and sends the whole set back through each item's own Save or Delete.
' SQL Server calls go through DBWork and OleDb calls through ACCWork. Each loader copies every row
' into memory and closes the reader, then turns each row into a new BFOMessage through GetObject
' and appends it with the one-argument Add. Most members catch their errors and show them in a
' message box instead of throwing, so a failing Boolean method returns False. The display helpers
' show the items in key order.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing
Imports BLData60
Public Class BFOColMessage
    Inherits BNHBaseDataClass
    Implements IEnumerable

    ''' <summary>
    ''' Items are ordered by key, so enumeration, Save, Delete and both display helpers all run in
    ''' key order. All keys must be comparable with one another, because the list compares each new
    ''' key against the existing ones.
    ''' </summary>
    Dim mCol As New SortedList
    Dim mvarIsSaveInput As Boolean
    Public Property IsSaveInput() As Boolean
        Get
            Return mvarIsSaveInput
        End Get
        Set(ByVal value As Boolean)
            mvarIsSaveInput = value
        End Set
    End Property
    ''' <summary>
    ''' GetObject copies this value onto every item it builds, but only when it is not Nothing, so
    ''' it must be set before a loader is called.
    ''' </summary>
    Dim mvarReportFileName As String
    Public Property ReportFileName() As String
        Get
            Return mvarReportFileName
        End Get
        Set(ByVal value As String)
            mvarReportFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Example: with keys 0, 1 and 2, removing key 2 makes the next key 2 again, because the new
    ''' key is one past whatever key is now last. A duplicate key throws inside SortedList.Add; the
    ''' error is shown and the item is not added.
    ''' </summary>
    Public Sub Add(ByRef mObj As BFOMessage)
        Try
            ' The key follows the last key, so items loaded into an empty collection get keys 0,
            ' 1, 2 in arrival order, and a key freed by Remove is not handed out again.
            mCol.Add(If(mCol.Count = 0, 0, mCol.GetKey(mCol.Count - 1) + 1), mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The caller chooses the key. A key that already exists, or one that cannot be compared with
    ''' the existing keys, is shown as an error and the item is not stored.
    ''' </summary>
    Public Sub Add(ByRef mObj As BFOMessage, ByRef Key As Object)
        Try
            mCol.Add(Key, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The KeyID value is never read; only the choice of this overload matters. Items added this
    ''' way are keyed by their ID, which is the key that Remove(mObj) looks for.
    ''' </summary>
    Public Sub Add(ByRef mObj As BFOMessage, ByRef KeyID As Boolean)
        Try
            mCol.Add(mObj.ID, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' This overload is chosen only because a third argument is passed, and IsAccess itself is
    ''' never read. It differs from the two-argument version only in copying ACCWork rather than
    ''' DBWork onto the new item. The row must supply at least 16 columns in the fixed order shown,
    ''' from ID at index 0 to RoomNo at index 15. A shorter row throws, the error is shown and False
    ''' is returned.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BFOMessage, ByRef mRow As Object, ByRef IsAccess As Boolean) As Boolean
        Try
            mObj = New BFOMessage
            mObj.ACCWork = Me.ACCWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title
            If Not ReportFileName Is Nothing Then
                mObj.ReportFileName = ReportFileName
            End If
            ' A DBNull column falls back to 0 for numeric fields and "" for text fields. Dates
            ' fall back to BNH_MIN_DATE (1/1/1900), so code reading them compares against that
            ' value, not Nothing.
            mObj.ID = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)
            mObj.Parrent = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.NgayThang = IIf(Not IsDBNull(mRow(2)), mRow(2), BNH_MIN_DATE)
            mObj.InHouse = IIf(Not IsDBNull(mRow(3)), mRow(3), 0)
            mObj.MessageFrom = IIf(Not IsDBNull(mRow(4)), mRow(4), "")
            mObj.MessageSubject = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
            mObj.Message = IIf(Not IsDBNull(mRow(6)), mRow(6), "")
            mObj.Comment = IIf(Not IsDBNull(mRow(7)), mRow(7), "")
            mObj.Status = IIf(Not IsDBNull(mRow(8)), mRow(8), 0)
            mObj.FlagType = IIf(Not IsDBNull(mRow(9)), mRow(9), 0)
            mObj.NguoiGui = IIf(Not IsDBNull(mRow(10)), mRow(10), "")
            mObj.NgayNhan = IIf(Not IsDBNull(mRow(11)), mRow(11), BNH_MIN_DATE)
            mObj.NguoiNhan = IIf(Not IsDBNull(mRow(12)), mRow(12), "")
            mObj.GuestName = IIf(Not IsDBNull(mRow(13)), mRow(13), "")
            mObj.FistName = IIf(Not IsDBNull(mRow(14)), mRow(14), "")
            mObj.RoomNo = IIf(Not IsDBNull(mRow(15)), mRow(15), "")
            ' This line is reached only when every column has been assigned. Any exception leaves
            ' the default False, which makes the calling loader stop.
            GetObject = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' This SQL Server variant gives the new item DBWork, so that item's own Save and Delete work
    ''' against the same connection the collection loaded from.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BFOMessage, ByRef mRow As Object) As Boolean
        Try
            mObj = New BFOMessage
            mObj.DBWork = Me.DBWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title
            If Not ReportFileName Is Nothing Then
                mObj.ReportFileName = ReportFileName
            End If
            mObj.ID = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)
            mObj.Parrent = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.NgayThang = IIf(Not IsDBNull(mRow(2)), mRow(2), BNH_MIN_DATE)
            mObj.InHouse = IIf(Not IsDBNull(mRow(3)), mRow(3), 0)
            mObj.MessageFrom = IIf(Not IsDBNull(mRow(4)), mRow(4), "")
            mObj.MessageSubject = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
            mObj.Message = IIf(Not IsDBNull(mRow(6)), mRow(6), "")
            mObj.Comment = IIf(Not IsDBNull(mRow(7)), mRow(7), "")
            mObj.Status = IIf(Not IsDBNull(mRow(8)), mRow(8), 0)
            mObj.FlagType = IIf(Not IsDBNull(mRow(9)), mRow(9), 0)
            mObj.NguoiGui = IIf(Not IsDBNull(mRow(10)), mRow(10), "")
            mObj.NgayNhan = IIf(Not IsDBNull(mRow(11)), mRow(11), BNH_MIN_DATE)
            mObj.NguoiNhan = IIf(Not IsDBNull(mRow(12)), mRow(12), "")
            mObj.GuestName = IIf(Not IsDBNull(mRow(13)), mRow(13), "")
            mObj.FistName = IIf(Not IsDBNull(mRow(14)), mRow(14), "")
            mObj.RoomNo = IIf(Not IsDBNull(mRow(15)), mRow(15), "")
            GetObject = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#Region "LoadAll method"
    ''' <summary>
    ''' With the default table the procedure is DATA_FOMessage_Load_All. DBWork must already be
    ''' open, or ExecuteReader throws and the error is shown.
    ''' </summary>
    Public Function LoadAll() As Boolean
        Try
            Dim Comm As New SqlCommand
            Dim Reader As SqlDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_All"
            Comm.Connection = Me.DBWork
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ' A new array is allocated for each row because listobj stores the array
                ' reference. Refilling one shared array would leave every entry holding the last
                ' row's values.
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            ' The reader is closed before any BFOMessage is built, so the row mapping runs with no
            ' open reader on the connection.
            Reader.Close()
            ' Loaders append to whatever the collection already holds, and new keys continue from
            ' the last key. Call RemoveAll first to get only this query's rows.
            For Each Value In listobj
                ' A row that fails to map ends the load with False. Rows mapped before it stay in
                ' the collection.
                If Not GetObject(mObj, Value) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadAll = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' The IsAccess value is ignored, and the OleDb path runs the same procedure name through
    ''' ACCWork. Each row is mapped by the three-argument GetObject, so the items carry ACCWork.
    ''' </summary>
    Public Function LoadAll(ByRef IsAccess As Boolean) As Boolean
        Try
            Dim Comm As New OleDb.OleDbCommand
            Dim Reader As OleDb.OleDbDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_All"
            Comm.Connection = Me.ACCWork
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value, True) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadAll = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region
#Region "Load methods "
    Public Function LoadByNgayThang(ByRef NgayDau As DateTime, ByRef NgayCuoi As DateTime) As Boolean
        Try
            Dim Comm As New SqlCommand
            Dim Reader As SqlDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByNgayThang"
            Comm.Connection = Me.DBWork
            Comm.Parameters.AddWithValue("@mvarNgayDau", NgayDau)
            Comm.Parameters.AddWithValue("@mvarNgayCuoi", NgayCuoi)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByNgayThang = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function LoadByParent(ByRef Parent As Integer) As Boolean
        Try
            Dim Comm As New SqlCommand
            Dim Reader As SqlDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByParent"
            Comm.Connection = Me.DBWork
            Comm.Parameters.AddWithValue("@mvarParent", Parent)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByParent = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function LoadByStatus(ByRef Status As BFOMessage.TypeStatusMessage) As Boolean
        Try
            Dim Comm As New SqlCommand
            Dim Reader As SqlDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByStatus"
            Comm.Connection = Me.DBWork
            Comm.Parameters.AddWithValue("@mvarStatus", Status)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByStatus = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function LoadByFlagType(ByRef FlagType As Integer) As Boolean
        Try
            Dim Comm As New SqlCommand
            Dim Reader As SqlDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByFlagType"
            Comm.Connection = Me.DBWork
            Comm.Parameters.AddWithValue("@mvarFlagType", FlagType)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByFlagType = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function LoadByInHouse(ByRef InHouse As Integer) As Boolean
        Try
            Dim Comm As New SqlCommand
            Dim Reader As SqlDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByInHouse"
            Comm.Connection = Me.DBWork
            Comm.Parameters.AddWithValue("@mvarInHouse", InHouse)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByInHouse = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region
#Region "Access Tim Kiem "
    ''' <summary>
    ''' IsAccess only selects this OleDb overload. Its value is never read.
    ''' </summary>
    Public Function LoadByInHouse(ByRef InHouse As Integer, ByRef IsAccess As Boolean) As Boolean
        Try
            Dim Comm As New OleDb.OleDbCommand
            Dim Reader As OleDb.OleDbDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByInHouse"
            Comm.Connection = Me.ACCWork
            ' OleDb binds parameters by position, not by name, so the order of the AddWithValue
            ' calls must match the parameter order of the saved query.
            Comm.Parameters.AddWithValue("@mvarInHouse", InHouse)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value, True) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByInHouse = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Both dates are bound by position through OleDb, so NgayDau must stay first and NgayCuoi
    ''' second.
    ''' </summary>
    Public Function LoadByNgayThang(ByRef NgayDau As DateTime, ByRef NgayCuoi As DateTime, ByRef IsAccess As Boolean) As Boolean
        Try
            Dim Comm As New OleDb.OleDbCommand
            Dim Reader As OleDb.OleDbDataReader
            Dim Value As Object
            Dim mObj As BFOMessage
            Dim listobj As ArrayList
            Dim values As Object()

            Comm.CommandText = TableName + "_Load_ByNgayThang"
            Comm.Connection = Me.ACCWork
            Comm.Parameters.AddWithValue("@mvarNgayDau", NgayDau)
            Comm.Parameters.AddWithValue("@mvarNgayCuoi", NgayCuoi)
            Comm.CommandType = CommandType.StoredProcedure
            Reader = Comm.ExecuteReader()
            listobj = New ArrayList
            Do While (Reader.Read())
                ReDim values(Reader.FieldCount - 1)
                Reader.GetValues(values)
                listobj.Add(values)
                values = Nothing
            Loop
            Reader.Close()
            For Each Value In listobj
                If Not GetObject(mObj, Value, True) Then Exit Function
                Add(mObj)
                mObj = Nothing
            Next
            LoadByNgayThang = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Each item chooses its delete path from its own DataIOMethod. An item with any other method
    ''' is not deleted, yet it is still cleared from the list afterwards. If one item's Delete
    ''' throws, the loop stops before RemoveAll, so every item stays in the list, including those
    ''' already deleted.
    ''' </summary>
    Public Overrides Function Delete() As Boolean
        Dim mObj As BFOMessage
        Try
            Dim enumx As IDictionaryEnumerator
            ' The list can be enumerated directly here because nothing is removed from it until
            ' the loop has finished.
            enumx = mCol.GetEnumerator
            Do While enumx.MoveNext
                mObj = enumx.Value
                If mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Sqlserver2000 Then
                    mObj.Delete()
                ElseIf mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.MSaccess Then
                    mObj.Delete(True)
                End If
            Loop
            RemoveAll()
            Delete = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Dispatch works as in Delete, by each item's DataIOMethod, but the items stay in the
    ''' collection afterwards. An exception stops the loop, so later items are not saved.
    ''' </summary>
    Public Overrides Function Save() As Boolean
        Dim mObj As BFOMessage
        Try
            Dim enumx As IDictionaryEnumerator
            enumx = mCol.GetEnumerator
            Do While enumx.MoveNext
                mObj = enumx.Value
                If mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Sqlserver2000 Then
                    mObj.Save()
                ElseIf mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.MSaccess Then
                    mObj.Save(True)
                End If
            Loop
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' A key that is not present makes SortedList return Nothing rather than throw. A Nothing key,
    ''' or one that cannot be compared with the stored keys, throws; the error is shown and Nothing
    ''' is returned.
    ''' </summary>
    Default ReadOnly Property Item(ByVal vntIndexKey As Object) As BFOMessage
        Get
            Try
                Item = mCol(vntIndexKey)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' mCol(nPos) is still a key lookup, not a positional one. The integer is matched against the
    ''' keys, so it lines up with position only while the keys are 0, 1, 2 and so on with no gaps.
    ''' </summary>
    Default ReadOnly Property Item(ByVal nPos As Integer) As BFOMessage
        Get
            Try
                Item = mCol(nPos)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property
    ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property
    ''' <summary>
    ''' This returns the enumerator of the Values collection, so For Each over this object yields
    ''' BFOMessage items in key order rather than key/value pairs. Changing the collection while it
    ''' is being enumerated makes the enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.Values.GetEnumerator
    End Function
    ''' <summary>
    ''' The item is removed by its ID, so this finds only items whose key equals their ID, such as
    ''' those added with Add(mObj, KeyID). A missing key is ignored by SortedList. A Nothing
    ''' argument throws to the caller, because this method has no handler.
    ''' </summary>
    Public Sub Remove(ByRef mObj As BFOMessage)
        mCol.Remove(mObj.ID)
    End Sub

    ''' <summary>
    ''' Passing a BFOMessage selects the more specific overload above. This one is used only for
    ''' other key values.
    ''' </summary>
    Public Sub Remove(ByRef Key As Object)
        Try
            mCol.Remove(Key)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' TableName is the prefix of every procedure name, for example DATA_FOMessage_Load_ByStatus.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        TableName = "DATA_FOMessage"
    End Sub
    ''' <summary>
    ''' The given Table replaces the default prefix. For example, "X" makes LoadAll run X_Load_All.
    ''' </summary>
    Public Sub New(ByVal Table As String)
        MyBase.New()
        TableName = "DATA_FOMessage"
        TableName = Table
    End Sub
    ''' <summary>
    ''' The sorter is cleared so the rows appear in the collection's key order. Rows are appended to
    ''' whatever the ListView already holds.
    ''' </summary>
    Public Function ShowToListView(ByVal Lv As ListView, Optional ByVal AddItem As Boolean = False) As Boolean
        Dim i As Integer
        If Not Lv Is Nothing Then
            Lv.ListViewItemSorter = Nothing
        End If
        Dim LvItem As ListViewItem
        If AddItem Then
            LvItem = New ListViewItem
            LvItem.Text = "Add New..."
            LvItem.Tag = ADD_NEW_ITEM
            Lv.Items.Add(LvItem)
            ' A new ListViewItem starts with one subitem for its text, so with 3 columns this loop
            ' brings it to 4. The extra blanks let it line up with the data rows.
            For i = 1 To Lv.Columns.Count
                LvItem.SubItems.Add("")
            Next
            LvItem.Font = New Font(LvItem.Font, LvItem.Font.Style Or FontStyle.Bold)
        End If
        Dim mObj As BFOMessage
        For Each mObj In mCol.Values
            ' Each item adds its own row through BFOMessage.ShowToListView. This method only sets
            ' the order and the optional first row.
            mObj.ShowToListView(Lv)
            mObj = Nothing
        Next
        ShowToListView = True
    End Function
    ''' <summary>
    ''' The BFOMessage objects themselves become the combo box items, so SelectedItem returns the
    ''' object. The text shown is whatever the ComboBox derives from each object.
    ''' </summary>
    Public Function ShowToComboBox(ByRef cbShow As ComboBox) As Boolean
        Try
            Dim mObj As BFOMessage
            cbShow.Items.Clear()
            For Each mObj In mCol.Values
                cbShow.Items.Add(mObj)
                mObj = Nothing
            Next
            ShowToComboBox = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' This only empties the in-memory list. Nothing is deleted from the database.
    ''' </summary>
    Public Sub RemoveAll()
        mCol.Clear()
    End Sub
    ''' <summary>
    ''' Unlike the parameterless Save, every item gets the same IsAccess flag, whatever its own
    ''' DataIOMethod is.
    ''' </summary>
    Public Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Try
            Dim mObj As BFOMessage
            For Each mObj In Me
                mObj.Save(IsAccess)
            Next
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' The same IsAccess flag goes to every item, and each item is then removed from the list.
    ''' </summary>
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Try
            Dim mObj As BFOMessage
            ' The values are copied into an ArrayList first, because removing entries from mCol
            ' while enumerating it directly would throw.
            For Each mObj In New ArrayList(mCol.Values)
                mObj.Delete(IsAccess)
                ' IndexOfValue finds the item's current position, so it can be removed by position
                ' whatever key it was stored under.
                mCol.RemoveAt(mCol.IndexOfValue(mObj))
            Next
            Delete = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
End Class
