' Holds one front-office message record, moves it between the database and a bound form, and shows
' it in list views. Load, Save and Delete each come in two forms: the parameterless ones run a
' SqlCommand on DBWork, and the IsAccess overloads run an OleDbCommand on ACCWork. Both build
' stored procedure names from TableName plus a suffix. Load fills the private fields through
' GetObject, which reads one row by column position, and Save writes the fields back, storing the
' generated key in mvarID for a new record. SetControlToObject must run before ResetControls or
' any text box event, because it binds the form's controls to the WithEvents fields the handlers
' listen on.
Imports BLData60.BNHDataLibrary
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Public Class BFOMessage
    Inherits BLData60.BNHBaseDataClass
    ''' <summary>
    ''' Counts instances built by either constructor. Clones made by Copy bypass the constructors
    ''' and are not counted.
    ''' </summary>
    Private Shared mintCount As Integer
    Public Enum TypeStatus2
        Open = 0
        Finished = 1
    End Enum
    Public Enum TypeStatusMessage
        Unread = 0
        Read = 1
        Reply = 2
    End Enum
    Private mvarReportFileName As String
    Public Property ReportFileName() As String
        Get
            Return mvarReportFileName
        End Get
        Set(ByVal Value As String)
            mvarReportFileName = Value
        End Set
    End Property
    ''' <summary>
    ''' These WithEvents fields stay Nothing until SetControlToObject assigns them. That assignment
    ''' is what attaches the Handles clauses of the text box handlers further down.
    ''' </summary>
    Private WithEvents cmdOK As Button
    Private WithEvents cmdCancel As Button
    Private WithEvents cmdNone As Button
    Private WithEvents cmdPrint As Button
    Private WithEvents txtParrent As TextBox
    Private WithEvents txtNgayThang As TextBox
    Private WithEvents txtInHouse As TextBox
    Private WithEvents txtMessageFrom As TextBox
    Private WithEvents txtMessageSubject As TextBox
    Private WithEvents txtMessage As TextBox
    Private WithEvents txtComment As TextBox
    Private WithEvents txtStatus As TextBox
    Private WithEvents txtFlagType As TextBox
    '- Data ----------------------------------------------
    Private mvarID As Int32
    Private mvarParrent As Int32
    ''' <summary>
    ''' 1/1/1900 is the "no date" value. GetObject also uses it for a null date.
    ''' </summary>
    Private mvarNgayThang As Date = BNH_MIN_DATE
    Private mvarInHouse As Int32
    Private mvarMessageFrom As String = ""
    Private mvarMessageSubject As String = ""
    Private mvarMessage As String = ""
    Private mvarComment As String = ""
    Private mvarStatus As TypeStatusMessage
    Private mvarFlagType As Int32
    Private mvarNguoiGui As String = ""
    ''' <summary>
    ''' Shares the 1/1/1900 null value with NgayThang and appears in StatusShow's "Received at" text
    ''' once the status is Read.
    ''' </summary>
    Private mvarNgayNhan As Date = BNH_MIN_DATE
    Private mvarNguoiNhan As String = ""
    ''' <summary>
    ''' GuestName, FistName and RoomNo are filled only by GetObject from columns 13 to 15. Neither
    ''' Save overload sends them.
    ''' </summary>
    Private mvarGuestName As String
    Private mvarRoomNo As String
    Private mvarTimeCreate As String
    Private mvarFistName As String

    '- End of Data ---------------------------------------
    '-----------------------------------------------------

    Public ReadOnly Property FullName() As String
        Get
            ' If neither name was loaded, both fields are Nothing, which concatenation treats as
            ' empty, giving a single space.
            Return mvarGuestName & " " & mvarFistName
        End Get
    End Property
    Public Property FistName() As String
        Get
            Return mvarFistName
        End Get
        Set(ByVal Value As String)
            mvarFistName = Value
        End Set
    End Property
    Public ReadOnly Property TimeCreate() As String
        Get
            ' Hour and Minute are not zero-padded, so 09:05 becomes "9:5" while 14:30 becomes
            ' "14:30".
            Return mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
        End Get
    End Property

    Public Property RoomNo() As String
        Get
            Return mvarRoomNo
        End Get
        Set(ByVal Value As String)
            mvarRoomNo = Value
        End Set
    End Property

    Public Property GuestName() As String
        Get
            Return mvarGuestName
        End Get
        Set(ByVal Value As String)
            mvarGuestName = Value
        End Set
    End Property


    Public Property NguoiGui() As String
        Get
            Return mvarNguoiGui
        End Get
        Set(ByVal Value As String)
            mvarNguoiGui = Value
        End Set
    End Property
    Public Property NgayNhan() As Date
        Get
            Return mvarNgayNhan
        End Get
        Set(ByVal Value As Date)
            mvarNgayNhan = Value
        End Set
    End Property
    Public Property NguoiNhan() As String
        Get
            Return mvarNguoiNhan
        End Get
        Set(ByVal Value As String)
            mvarNguoiNhan = Value
        End Set
    End Property
    Public Property ID() As Int32
        Get
            Return mvarID
        End Get
        Set(ByVal Value As Int32)
            mvarID = Value
        End Set
    End Property
    Public Property Parrent() As Int32
        Get
            Return mvarParrent
        End Get
        Set(ByVal Value As Int32)
            mvarParrent = Value
        End Set
    End Property
    Public Property NgayThang() As Date
        Get
            Return mvarNgayThang
        End Get
        Set(ByVal Value As Date)
            mvarNgayThang = Value
        End Set
    End Property
    Public Property InHouse() As Int32
        Get
            Return mvarInHouse
        End Get
        Set(ByVal Value As Int32)
            mvarInHouse = Value
        End Set
    End Property
    Public Property MessageFrom() As String
        Get
            Return mvarMessageFrom
        End Get
        Set(ByVal Value As String)
            mvarMessageFrom = Value
        End Set
    End Property
    Public Property MessageSubject() As String
        Get
            Return mvarMessageSubject
        End Get
        Set(ByVal Value As String)
            mvarMessageSubject = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return mvarMessage
        End Get
        Set(ByVal Value As String)
            mvarMessage = Value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return mvarComment
        End Get
        Set(ByVal Value As String)
            mvarComment = Value
        End Set
    End Property
    Public ReadOnly Property StatusShow() As String
        Get
            ' Status values outside the three cases fall through, and the property then returns
            ' Nothing.
            Select Case Status
                Case TypeStatusMessage.Read
                    ' The receipt date is turned into text with the current culture's date format.
                    Return "Received at " & mvarNgayNhan & " by " & mvarNguoiNhan
                Case TypeStatusMessage.Reply
                    Return "Replied"
                Case TypeStatusMessage.Unread
                    Return "Unread"
            End Select
        End Get
    End Property
    Public Property Status() As TypeStatusMessage
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As TypeStatusMessage)
            mvarStatus = Value
        End Set
    End Property
    Public Property FlagType() As Int32
        Get
            Return mvarFlagType
        End Get
        Set(ByVal Value As Int32)
            mvarFlagType = Value
        End Set
    End Property
    ''' <summary>
    ''' mForm is late bound, so it may be any form exposing controls with these exact names. A
    ''' missing name raises at run time; it is shown in a message box, the function returns False,
    ''' and the fields assigned before it stay bound.
    ''' </summary>
    Protected Friend Function SetControlToObject(ByRef mForm As Object) As Boolean
        Try
            txtParrent = mForm.txtParrent
            txtNgayThang = mForm.txtNgayThang
            txtInHouse = mForm.txtInHouse
            txtMessageFrom = mForm.txtMessageFrom
            txtMessageSubject = mForm.txtMessageSubject
            txtMessage = mForm.txtMessage
            txtComment = mForm.txtComment
            txtStatus = mForm.txtStatus
            txtFlagType = mForm.txtFlagType
            cmdOK = mForm.cmdOK
            cmdCancel = mForm.cmdCancel
            cmdNone = mForm.cmdNone
            cmdPrint = mForm.cmdPrint
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Works on the fields bound by SetControlToObject, not on mForm, so if binding has not run the
    ''' first access throws and the catch reports it. Numeric boxes get "0" and text boxes an empty
    ''' string. Any box whose text changes to "0" fires TextChanged and so enables cmdOK through
    ''' txt_KeyChange.
    ''' </summary>
    Protected Friend Function ResetControls(ByRef mForm As Object) As Boolean
        Try
            With Me
                .txtParrent.Text = "0"
                .txtNgayThang.Text = ""
                .txtInHouse.Text = "0"
                .txtMessageFrom.Text = ""
                .txtMessageSubject.Text = ""
                .txtMessage.Text = ""
                .txtComment.Text = ""
                .txtStatus.Text = "0"
                .txtFlagType.Text = "0"
            End With
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies the first row of the reader into the fields by column position 0 to 15, so the _Load
    ''' procedure's select list must keep that order. IIf evaluates both branches, which works here
    ''' because GetValue on a null column returns DBNull rather than throwing; the chosen value is
    ''' then converted to the field's type. With no row, the fields keep their old values and True
    ''' is still returned. The reader is closed on both paths, and after an exception the function
    ''' returns the default False.
    ''' </summary>
    Private Function GetObject(ByRef myReader As OleDbDataReader, ByRef IsAccess As Boolean) As Boolean
        Try
            If myReader.Read Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParrent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarNgayThang = IIf(myReader.IsDBNull(2), BNH_MIN_DATE, myReader.GetValue(2))
                mvarInHouse = IIf(myReader.IsDBNull(3), 0, myReader.GetValue(3))
                mvarMessageFrom = IIf(myReader.IsDBNull(4), "", myReader.GetValue(4))
                mvarMessageSubject = IIf(myReader.IsDBNull(5), "", myReader.GetValue(5))
                mvarMessage = IIf(myReader.IsDBNull(6), "", myReader.GetValue(6))
                mvarComment = IIf(myReader.IsDBNull(7), "", myReader.GetValue(7))
                mvarStatus = IIf(myReader.IsDBNull(8), 0, myReader.GetValue(8))
                mvarFlagType = IIf(myReader.IsDBNull(9), 0, myReader.GetValue(9))
                mvarNguoiGui = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarNgayNhan = IIf(myReader.IsDBNull(11), BNH_MIN_DATE, myReader.GetValue(11))
                mvarNguoiNhan = IIf(myReader.IsDBNull(12), "", myReader.GetValue(12))
                mvarGuestName = IIf(myReader.IsDBNull(13), "", myReader.GetValue(13))
                mvarFistName = IIf(myReader.IsDBNull(14), "", myReader.GetValue(14))
                mvarRoomNo = IIf(myReader.IsDBNull(15), "", myReader.GetValue(15))
            End If
            myReader.Close()
            Return True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same column mapping as the OleDb overload, and Load's SQL path depends on it.
    ''' </summary>
    Private Function GetObject(ByRef myReader As SqlDataReader) As Boolean
        Try
            If myReader.Read Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParrent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarNgayThang = IIf(myReader.IsDBNull(2), BNH_MIN_DATE, myReader.GetValue(2))
                mvarInHouse = IIf(myReader.IsDBNull(3), 0, myReader.GetValue(3))
                mvarMessageFrom = IIf(myReader.IsDBNull(4), "", myReader.GetValue(4))
                mvarMessageSubject = IIf(myReader.IsDBNull(5), "", myReader.GetValue(5))
                mvarMessage = IIf(myReader.IsDBNull(6), "", myReader.GetValue(6))
                mvarComment = IIf(myReader.IsDBNull(7), "", myReader.GetValue(7))
                mvarStatus = IIf(myReader.IsDBNull(8), 0, myReader.GetValue(8))
                mvarFlagType = IIf(myReader.IsDBNull(9), 0, myReader.GetValue(9))
                mvarNguoiGui = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarNgayNhan = IIf(myReader.IsDBNull(11), BNH_MIN_DATE, myReader.GetValue(11))
                mvarNguoiNhan = IIf(myReader.IsDBNull(12), "", myReader.GetValue(12))
                mvarGuestName = IIf(myReader.IsDBNull(13), "", myReader.GetValue(13))
                mvarFistName = IIf(myReader.IsDBNull(14), "", myReader.GetValue(14))
                mvarRoomNo = IIf(myReader.IsDBNull(15), "", myReader.GetValue(15))
            End If
            myReader.Close()
            Return True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' mvarID must be set before the call, since it is the only parameter sent. If GetObject fails,
    ''' Exit Function returns False; an exception from ExecuteReader is shown and also yields False.
    ''' </summary>
    Public Overrides Function Load() As Boolean
        Dim myDC As New SqlCommand
        Try
            Dim myReader As SqlDataReader
            myDC.CommandText = Me.TableName & "_Load"
            myDC.Connection = DBWork
            myDC.Parameters.AddWithValue("@mvarID", mvarID)
            myDC.CommandType = CommandType.StoredProcedure
            myReader = myDC.ExecuteReader
            If Not GetObject(myReader) Then Exit Function
            myReader = Nothing
            myDC = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' The Access path of Load runs the same procedure name and parameter through OleDb on ACCWork.
    ''' </summary>
    Public Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
        Dim myDC As New OleDbCommand
        Dim myReader As OleDbDataReader
        Try
            myDC.CommandText = Me.TableName & "_Load"
            myDC.Connection = ACCWork
            myDC.Parameters.AddWithValue("@mvarID", mvarID)
            myDC.CommandType = CommandType.StoredProcedure
            myReader = myDC.ExecuteReader
            If Not GetObject(myReader, True) Then Exit Function
            myReader = Nothing
            myDC = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Overrides Function Save() As Boolean
        Dim myDC As New SqlCommand
        If mvarID = 0 Then
            myDC.CommandText = Me.TableName & "_Insert"
            myDC.Parameters.AddWithValue("@mvarID", mvarID)
            myDC.Parameters("@mvarID").Direction = ParameterDirection.Output
        Else
            myDC.Parameters.AddWithValue("@mvarID", mvarID)
            myDC.CommandText = Me.TableName & "_Update"
        End If
        myDC.Connection = DBWork
        myDC.CommandType = CommandType.StoredProcedure
        myDC.Parameters.AddWithValue("@mvarParrent", mvarParrent)
        myDC.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
        myDC.Parameters.AddWithValue("@mvarInHouse", mvarInHouse)
        myDC.Parameters.AddWithValue("@mvarMessageFrom", mvarMessageFrom)
        myDC.Parameters.AddWithValue("@mvarMessageSubject", mvarMessageSubject)
        myDC.Parameters.AddWithValue("@mvarMessage", mvarMessage)
        myDC.Parameters.AddWithValue("@mvarComment", mvarComment)
        myDC.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        myDC.Parameters.AddWithValue("@mvarFlagType", mvarFlagType)
        myDC.Parameters.AddWithValue("@mvarNguoiGui", mvarNguoiGui)
        myDC.Parameters.AddWithValue("@mvarNgayNhan", mvarNgayNhan)
        myDC.Parameters.AddWithValue("@mvarNguoiNhan", mvarNguoiNhan)
        Try
            myDC.ExecuteNonQuery()
            If mvarID = 0 Then
                ' Reads the key that the insert procedure wrote into the output parameter.
                mvarID = myDC.Parameters("@mvarID").Value
            End If
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try

        myDC = Nothing
    End Function
    Public Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Dim myDC As New OleDbCommand
        If mvarID = 0 Then
            myDC.CommandText = Me.TableName & "_Insert"
        Else
            myDC.Parameters.AddWithValue("@mvarID", mvarID)
            myDC.CommandText = Me.TableName & "_Update"
        End If
        myDC.Connection = ACCWork
        myDC.CommandType = CommandType.StoredProcedure
        myDC.Parameters.AddWithValue("@mvarParrent", mvarParrent)
        myDC.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
        myDC.Parameters.AddWithValue("@mvarInHouse", mvarInHouse)
        myDC.Parameters.AddWithValue("@mvarMessageFrom", mvarMessageFrom)
        myDC.Parameters.AddWithValue("@mvarMessageSubject", mvarMessageSubject)
        myDC.Parameters.AddWithValue("@mvarMessage", mvarMessage)
        myDC.Parameters.AddWithValue("@mvarComment", mvarComment)
        myDC.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        myDC.Parameters.AddWithValue("@mvarFlagType", mvarFlagType)
        myDC.Parameters.AddWithValue("@mvarNguoiGui", mvarNguoiGui)
        myDC.Parameters.AddWithValue("@mvarNgayNhan", mvarNgayNhan)
        myDC.Parameters.AddWithValue("@mvarNguoiNhan", mvarNguoiNhan)

        Try
            myDC.ExecuteNonQuery()
            If mvarID = 0 Then
                ' The new key is fetched with a second command on the same ACCWork connection,
                ' since @@IDENTITY is tracked per connection. If that fetch fails, the row stays
                ' inserted and mvarID stays 0, and Save still returns True after the message.
                Dim Command1 As New OleDbCommand
                Command1.Connection = ACCWork
                Command1.CommandText = "SELECT @@IDENTITY " 'lay gia tri cua Khoa chinh vua insert vao
                Try
                    mvarID = Command1.ExecuteScalar
                    Command1 = Nothing
                Catch ex1 As Exception
                    Command1 = Nothing
                    MessageBox.Show(ex1.Message.ToString & "Can't get object's ID after inserted to database", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try

        myDC = Nothing
    End Function

    ''' <summary>
    ''' Only enables cmdOK when a box holds non-blank text; clearing a box does not disable it here.
    ''' sender is late bound, so the Text access relies on Option Strict being off.
    ''' </summary>
    Private Sub txt_KeyChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txtParrent.TextChanged, txtNgayThang.TextChanged, txtInHouse.TextChanged, txtMessageFrom.TextChanged, txtMessageSubject.TextChanged, txtMessage.TextChanged, txtComment.TextChanged, txtStatus.TextChanged, _
    txtFlagType.TextChanged
        If sender.text.trim <> "" Then
            cmdOK.Enabled = True
        End If
    End Sub
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
    txtParrent.KeyDown, txtNgayThang.KeyDown, txtInHouse.KeyDown, txtMessageFrom.KeyDown, txtMessageSubject.KeyDown, txtMessage.KeyDown, txtComment.KeyDown, txtStatus.KeyDown, _
    txtFlagType.KeyDown
        ' Enter is turned into a Tab keystroke, so focus moves to the next control in tab order.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txt_Hilight(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txtParrent.GotFocus, txtNgayThang.GotFocus, txtInHouse.GotFocus, txtMessageFrom.GotFocus, txtMessageSubject.GotFocus, txtMessage.GotFocus, txtComment.GotFocus, txtStatus.GotFocus, _
    txtFlagType.GotFocus
        ' Read-only boxes keep their colour. Editable ones turn yellow while focused and return to
        ' white in txt_UnHilight.
        If Not sender.ReadOnly Then
            sender.BackColor = Color.Yellow
        End If
    End Sub
    Private Sub txt_UnHilight(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txtParrent.LostFocus, txtNgayThang.LostFocus, txtInHouse.LostFocus, txtMessageFrom.LostFocus, txtMessageSubject.LostFocus, txtMessage.LostFocus, txtComment.LostFocus, txtStatus.LostFocus, _
    txtFlagType.LostFocus
        If Not sender.ReadOnly Then
            sender.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Sets the default table name, so the procedures become DATA_FOMessage_Load, _Insert, _Update,
    ''' _Delete and _Delete_ByParent.
    ''' </summary>
    Sub New()
        mintCount = mintCount + 1
        TableName = "DATA_FOMessage"
    End Sub

    Sub New(ByVal Table As String)
        mintCount = mintCount + 1
        TableName = "DATA_FOMessage"
        ' The argument replaces the default just assigned. UpdateStatus and UpdateRead still call
        ' the fixed DATA_FOMessage procedures whatever table is set.
        TableName = Table
    End Sub
    'rao tat don phim
    Private Sub Check_NumberData(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtParrent.KeyPress, txtInHouse.KeyPress, txtStatus.KeyPress, txtFlagType.KeyPress

        ' Applies to the four numeric boxes: a keystroke that IsNumber rejects is discarded by
        ' marking it handled.
        If Not IsNumber(e) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Lv may be a ListView, in which case a new row is appended, or an existing ListViewItem,
    ''' whose owning ListView is then used. The column count picks the layout. One to four columns
    ''' show date, sender, message and StatusShow in turn, six columns show date, time, room, full
    ''' name, NguoiGui and status, and any other count leaves the cells empty. Dates are converted
    ''' to text with the current culture.
    ''' </summary>
    Public Function ShowToListView(ByRef Lv As Object) As Boolean
        Try
            Dim Lw As Windows.Forms.ListView = Nothing
            Dim LItem As Windows.Forms.ListViewItem
            If TypeOf Lv Is ListView Then
                Lw = Lv
                LItem = Lw.Items.Add("")
                ' SubItems already holds the item text at index 0, so adding one entry per column
                ' leaves Columns.Count + 1 entries. With six columns that gives indexes 0 to 6,
                ' enough for the writes up to index 5.
                For I As Integer = 1 To Lw.Columns.Count
                    LItem.SubItems.Add("")
                Next
            Else
                ' If Lv is neither a ListView nor a ListViewItem, this conversion throws and the
                ' catch reports it.
                LItem = Lv
                Lw = LItem.ListView
            End If
            With LItem
                ' Tag holds this object, so code reading the row can get the record back from it.
                .Tag = Me
                Select Case Lw.Columns.Count
                    Case 1
                        .Text = mvarNgayThang
                    Case 2
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarMessageFrom
                    Case 3
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarMessageFrom
                        .SubItems(2).Text = mvarMessage
                    Case 4
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarMessageFrom
                        .SubItems(2).Text = mvarMessage
                        .SubItems(3).Text = StatusShow
                    Case 6
                        ' .Date drops the time, which TimeCreate shows in the next column.
                        .Text = mvarNgayThang.Date
                        .SubItems(1).Text = TimeCreate
                        .SubItems(2).Text = mvarRoomNo
                        .SubItems(3).Text = FullName
                        .SubItems(4).Text = mvarNguoiGui
                        .SubItems(5).Text = StatusShow
                End Select
            End With
            LItem = Nothing
            Lw = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the row at index nPos in place instead of appending one. That row must already have
    ''' enough subitems for the column layout; otherwise the index error is shown and the function
    ''' returns the default False.
    ''' </summary>
    Public Function ShowToListView(ByRef Lv As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim Lw As Windows.Forms.ListView = Nothing
            Dim LItem As Windows.Forms.ListViewItem

            If TypeOf Lv Is ListView Then
                Lw = Lv
                ' An nPos outside the Items range throws here and is reported by the catch.
                LItem = Lw.Items(nPos)
            Else
                LItem = Lv
                Lw = LItem.ListView
            End If
            With LItem
                .Tag = Me
                Select Case Lw.Columns.Count
                    Case 1
                        .Text = mvarNgayThang
                    Case 2
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarMessageFrom
                    Case 3
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarMessageFrom
                        .SubItems(2).Text = mvarMessage
                    Case 4
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarMessageFrom
                        .SubItems(2).Text = mvarMessage
                        .SubItems(3).Text = StatusShow
                    Case 6
                        .Text = mvarNgayThang.Date
                        .SubItems(1).Text = TimeCreate
                        .SubItems(2).Text = mvarRoomNo
                        .SubItems(3).Text = FullName
                        .SubItems(4).Text = mvarNguoiGui
                        .SubItems(5).Text = StatusShow
                End Select
            End With
            LItem = Nothing
            Lw = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' MemberwiseClone copies every field, including the bound control references. Resetting ID to
    ''' 0 makes Save take its insert branch, so saving gives the copy a new key. IsAccess picks the
    ''' OleDb or the SQL Save. If an exception occurs after the clone is made, the clone is still
    ''' returned.
    ''' </summary>
    Public Function Copy(Optional ByVal IsAccess As Boolean = False, Optional ByVal IsSave As Boolean = False) As BFOMessage
        Try
            Copy = Me.MemberwiseClone()
            Copy.ID = 0
            If IsSave Then

                If Not IsAccess Then
                    Copy.Save()
                Else
                    Copy.Save(True)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' An unsaved object (ID 0) counts as deleted without touching the database. On an exception
    ''' the message is shown and the function returns the default False.
    ''' </summary>
    Public Overrides Function Delete() As Boolean
        Dim myDC As New SqlCommand
        If mvarID = 0 Then
            Return True
        End If
        myDC.CommandText = Me.TableName & "_Delete"
        myDC.Connection = DBWork
        myDC.CommandType = CommandType.StoredProcedure
        myDC.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            myDC.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        myDC = Nothing
    End Function
    ''' <summary>
    ''' The Access path of Delete keeps the same ID-0 shortcut.
    ''' </summary>
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Dim myDC As New OleDbCommand
        If mvarID = 0 Then
            Return True
        End If
        myDC.CommandText = Me.TableName & "_Delete"
        myDC.Connection = ACCWork
        myDC.CommandType = CommandType.StoredProcedure
        myDC.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            myDC.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete = False
        End Try

        myDC = Nothing
    End Function
    ''' <summary>
    ''' The ID-0 guard matches Delete's, while the procedure itself receives only mvarParrent. On an
    ''' exception the function returns the default False.
    ''' </summary>
    Public Function DeleteByParent() As Boolean
        Dim myDC As New SqlCommand
        If mvarID = 0 Then
            Return True
        End If
        myDC.CommandText = Me.TableName & "_Delete_ByParent"
        myDC.Connection = DBWork
        myDC.CommandType = CommandType.StoredProcedure
        myDC.Parameters.AddWithValue("@mvarParrent", mvarParrent)
        Try
            myDC.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        myDC = Nothing
    End Function
    Public Function DeleteByParent(ByRef IsAccess As Boolean) As Boolean
        Dim myDC As New OleDbCommand
        If mvarID = 0 Then
            Return True
        End If
        myDC.CommandText = Me.TableName & "_Delete_ByParent"
        myDC.Connection = ACCWork
        myDC.CommandType = CommandType.StoredProcedure
        myDC.Parameters.AddWithValue("@mvarParrent", mvarParrent)
        Try
            myDC.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DeleteByParent = False
        End Try

        myDC = Nothing
    End Function

    ''' <summary>
    ''' The local status changes only after the procedure succeeds, so a failed call leaves the
    ''' object and StatusShow unchanged.
    ''' </summary>
    Public Function UpdateStatus(ByVal nTrangThai As TypeStatusMessage) As Boolean
        Dim myDC As New SqlCommand

        myDC.Parameters.AddWithValue("@mvarID", mvarID)
        myDC.Parameters.AddWithValue("@mvarStatus", nTrangThai)
        myDC.CommandText = "DATA_FOMessage_UpdateStatus"
        myDC.Connection = DBWork
        myDC.CommandType = CommandType.StoredProcedure
        Try
            myDC.ExecuteNonQuery()
            mvarStatus = nTrangThai
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        myDC = Nothing
    End Function
    ''' <summary>
    ''' The status is set to Read before the call, so the object reports Read even if the procedure
    ''' fails. NguoiNhan must be set beforehand because it is sent. NgayNhan is neither sent nor
    ''' changed here.
    ''' </summary>
    Public Function UpdateRead() As Boolean
        Dim myDC As New SqlCommand

        mvarStatus = TypeStatusMessage.Read
        myDC.Parameters.AddWithValue("@mvarID", mvarID)
        myDC.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        myDC.Parameters.AddWithValue("@mvarNguoiNhan", mvarNguoiNhan)
        myDC.CommandText = "DATA_FOMessage_UpdateRead"
        myDC.Connection = DBWork
        myDC.CommandType = CommandType.StoredProcedure
        Try
            myDC.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        myDC = Nothing
    End Function
End Class
