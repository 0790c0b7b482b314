' Maps one row of the DATA_FOTracerMessage table, or of another table passed to the constructor,
' to an object that loads, saves and deletes itself through stored procedures whose names start
' with the table name. One overload set talks to SQL Server through DBWork, and a second set,
' chosen by an IsAccess argument, uses the OleDb connection ACCWork. Form controls are attached by
' SetControlToObject, filled from the fields by ShowObject and cleared by ResetControls, and the
' WithEvents handlers react to typing and focus. The private fields are the shared state:
' GetObject fills them by column position, and Save, ShowToListView and the properties read them,
' with mvarID = 0 meaning the row is not stored yet.
Imports System.Data.SqlClient
Imports BLData60
'----------------------------------------------------------------------------------------------------------------------------
'*** Class Name     :   BFOTracerMessage
'*** Description    :   Processing with database table
'----------------------------------------------------------------------------------------------------------------------------
Public Class BFOTracerMessage
    Inherits BLData60.BNHBaseDataClass

    ''' <summary>
    ''' Counter shared by all instances; each constructor adds one, and nothing in this class ever
    ''' lowers it.
    ''' </summary>
    Private Shared mintCount As Integer
    '-----------------------------------------
    ' Autoincrement Class Member Variable
    '-----------------------------------------
    Private mvarReportFileName As String
    ''' <summary>
    ''' Plain stored value; no method in this class reads it.
    ''' </summary>
    Public Property ReportFileName() As String
        Get
            ReportFileName = mvarReportFileName
        End Get
        Set(ByVal Value As String)
            mvarReportFileName = Value
        End Set
    End Property

#Region "Control Variables"
    '********************************************************
    ' Variable for creating association between Visual Controls
    ' through form object and database object
    '********************************************************
#Region "Button Control"
    '-----------------------------------------
    Private WithEvents cmdOK As Button
    ''' <summary>
    ''' These button fields stay Nothing until SetControlToObject copies them from a form, so
    ''' ShowObject and the text handlers depend on that call having succeeded.
    ''' </summary>
    Private WithEvents cmdCancel As Button
    Private WithEvents cmdNone As Button
    Private WithEvents cmdPrint As Button
#End Region
#Region "Text Control"
    ''' <summary>
    ''' These text box fields are filled by SetControlToObject; the Handles clauses below attach the
    ''' event handlers as soon as a control is assigned here.
    ''' </summary>
    Private WithEvents txtParentMe As TextBox
    Private WithEvents txtNgayThang As TextBox
    Private WithEvents txtIDFrom As TextBox
    Private WithEvents txtIDTo As TextBox
    Private WithEvents txtInHouse As TextBox
    Private WithEvents txtGuest As TextBox
    Private WithEvents txtReservation As TextBox
    Private WithEvents txtMessageSubject As TextBox
    Private WithEvents txtMessage As TextBox
    Private WithEvents txtComment As TextBox
    Private WithEvents txtStatus As TextBox
    Private WithEvents txtFlagType As TextBox
#End Region
#End Region
#Region "Local Variables"
    ''' <summary>
    ''' Key of the row; 0 marks an object that Save will insert and that Delete and DeleteByParent
    ''' will skip.
    ''' </summary>
    Private mvarID As Integer 'local copy
    Private mvarParent As Integer 'local copy
    Private mvarParentMe As Integer 'local copy
    ''' <summary>
    ''' BNH_MIN_DATE serves as the "no date" marker. GetObject stores it for a NULL column, and
    ''' ShowObject shows today's date instead when it finds it.
    ''' </summary>
    Private mvarNgayThang As Date = BNH_MIN_DATE 'local copy
    Private mvarIDFrom As Integer 'local copy
    Private mvarIDTo As Integer 'local copy
    Private mvarInHouse As Integer 'local copy
    Private mvarGuest As Integer 'local copy
    Private mvarReservation As Integer 'local copy
    Private mvarMessageSubject As String = "" 'local copy
    Private mvarMessage As String = "" 'local copy
    Private mvarComment As String = "" 'local copy
    ''' <summary>
    ''' Drives the text of StatusShow, and UpdateResolved forces it to Read.
    ''' </summary>
    Private mvarStatus As BFOMessage.TypeStatusMessage 'local copy
    Private mvarFlagType As BFOTracerMessage.TypeTracer 'local copy
    ''' <summary>
    ''' These last six fields are filled by GetObject and sent by the SQL Server Save, and the
    ''' six-column ListView layout displays them.
    ''' </summary>
    Private mvarDateFrom As Date = BNH_MIN_DATE 'local copy
    Private mvarDateTo As Date = BNH_MIN_DATE 'local copy
    Private mvarDepartment As String = "" 'local copy
    Private mvarNguoiGui As String = "" 'local copy
    Private mvarNgayNhan As Date = BNH_MIN_DATE 'local copy
    Private mvarNguoiNhan As String = "" 'local copy
#End Region
#Region "Enumeration"
    ''' <summary>
    ''' Integer values are fixed explicitly because they are stored in the database, so renumbering
    ''' would change how existing rows read back.
    ''' </summary>
    Enum TypeTracer
        Tracer = 0
        AlertCheckIn = 1
        AlertCheckOut = 2
    End Enum
#End Region
#Region "Constructor and Initialization"
    ''' <summary>
    ''' These fields have no matching parameter in Save; they only come from columns 20 to 22 of the
    ''' load result or from their setters.
    ''' </summary>
    Private mvarRoomNo As String
    Private mvarTimeCreate As String
    Private mvarFistName As String
    Private mvarGuestName As String

    Public ReadOnly Property FullName As String
        Get
            ' Joins GuestName, a space and FistName in that order, so "A" and "B" give "A B". An
            ' empty part still leaves the space in place.
            FullName = Me.mvarGuestName & " " & Me.mvarFistName
        End Get
    End Property

    Public Property FistName As String
        Get

            Return Me.mvarFistName
        End Get
        Set(value As String)
            Me.mvarFistName = value
        End Set
    End Property

    Public ReadOnly Property TimeCreate As String
        Get
            ' Built from the Hour and Minute integers of mvarNgayThang without zero padding. For
            ' example, 14:30 gives "14:30" and 9:05 gives "9:5".
            TimeCreate = Me.mvarNgayThang.Hour & ":" & Me.mvarNgayThang.Minute
        End Get
    End Property


    Public Property RoomNo As String
        Get
            Return Me.mvarRoomNo
        End Get
        Set(value As String)
            Me.mvarRoomNo = value
        End Set
    End Property

    Public Property GuestName As String
        Get
            Return Me.mvarGuestName
        End Get
        Set(value As String)
            Me.mvarGuestName = value
        End Set
    End Property

    Public ReadOnly Property StatusShow() As String
        Get
            ' Any status other than the three listed leaves the result as Nothing.
            Select Case mvarStatus
                Case BFOMessage.TypeStatusMessage.Read
                    ' Trims the stored NguoiNhan value, so a resolved message with NguoiNhan "Ann
                    ' " shows "Resolved by Ann".
                    StatusShow = "Resolved by " + mvarNguoiNhan.Trim
                Case BFOMessage.TypeStatusMessage.Reply
                    StatusShow = "Replied"
                Case BFOMessage.TypeStatusMessage.Unread
                    StatusShow = "Unresolved"
            End Select
        End Get
    End Property
    '-----------------------------------------
    ' Constructor
    '-----------------------------------------
    Public Sub New()
        ' Default table name, used to build the names of the _Load, _Insert, _Update, _Delete and
        ' _Delete_ByParent procedures.
        mintCount = mintCount + 1
        TableName = "DATA_FOTracerMessage"
    End Sub
    Public Sub New(ByVal Table As String)
        mintCount = mintCount + 1
        TableName = "DATA_FOTracerMessage"
        ' The caller's table name replaces the default, so every procedure built from TableName
        ' targets that table; UpdateResolved still uses its fixed procedure name.
        TableName = Table
    End Sub
#End Region
#Region "Control Binding Management"
    '-----------------------------------------
    ' Function to link the variables to the properties
    '-----------------------------------------
    Protected Friend Function SetControlToObject(ByRef mForm As Object) As Boolean
        Try
            txtParentMe = mForm.txtParentMe
            txtNgayThang = mForm.txtNgayThang
            txtIDFrom = mForm.txtIDFrom
            txtIDTo = mForm.txtIDTo
            txtInHouse = mForm.txtInHouse
            txtGuest = mForm.txtGuest
            txtReservation = mForm.txtReservation
            txtMessageSubject = mForm.txtMessageSubject
            txtMessage = mForm.txtMessage
            txtComment = mForm.txtComment
            txtStatus = mForm.txtStatus
            txtFlagType = mForm.txtFlagType

            cmdOK = mForm.cmdOK
            cmdCancel = mForm.cmdCancel
            cmdNone = mForm.cmdNone
            cmdPrint = mForm.cmdPrint
            ' Success means all sixteen control references were copied.
            SetControlToObject = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetControlToObject = False
        End Try
    End Function
    ''' <summary>
    ''' Needs SetControlToObject to have run first, or the first assignment fails and the error is
    ''' shown with a False result.
    ''' </summary>
    Protected Friend Function ResetControls(ByRef mForm As Object) As Boolean
        Try

            ' The fields that accept only digits through Check_NumberData are reset to "0" and the
            ' free-text fields to empty.
            txtParentMe.Text = "0"
            txtNgayThang.Text = ""
            txtIDFrom.Text = "0"
            txtIDTo.Text = "0"
            txtInHouse.Text = ""
            txtGuest.Text = ""
            txtReservation.Text = ""
            txtMessageSubject.Text = ""
            txtMessage.Text = ""
            txtComment.Text = ""
            txtStatus.Text = "0"
            txtFlagType.Text = "0"


            ResetControls = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ResetControls = False
        End Try
    End Function
    '-----------------------------------------
    ' Function to set properties to control values
    '-----------------------------------------
    Friend Function ShowObject() As Boolean
        Try
            ' IIf evaluates both branches before choosing. A stored date shows only its date part,
            ' and the min-date marker shows the current date and time instead.
            txtNgayThang.Text = IIf(Me.mvarNgayThang <> BNH_MIN_DATE, Me.mvarNgayThang.Date, Date.Now)
            txtInHouse.Text = Me.mvarInHouse
            txtGuest.Text = Me.mvarGuest
            txtReservation.Text = Me.mvarReservation
            txtMessageSubject.Text = Me.mvarMessageSubject
            txtMessage.Text = Me.mvarMessage
            txtComment.Text = Me.mvarComment
            ' Shows the readable status text rather than the numeric value.
            txtStatus.Text = Me.StatusShow
            ' Printing is turned off for a record that was never saved. Nothing in this method
            ' turns it back on when ID is non-zero.
            If ID = 0 Then
                cmdPrint.Enabled = False
            End If
            ShowObject = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ShowObject = False
        End Try
    End Function
#End Region
#Region "Public Function for Class Management"
    '-----------------------------------------
    ' Get Object's Content
    '-----------------------------------------
    Private Function GetObject(ByRef myReader As System.Data.OleDb.OleDbDataReader, ByRef IsAccess As Boolean) As Boolean
        Try

            If myReader.Read() Then
                ' GetValue returns Object, and the assignment converts it to the field's type
                ' under late binding, so a column of an unexpected type fails here and lands in
                ' the Catch.
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarParentMe = IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2))
                mvarNgayThang = IIf(myReader.IsDBNull(3), BNH_MIN_DATE, myReader.GetValue(3))
                mvarIDFrom = IIf(myReader.IsDBNull(4), 0, myReader.GetValue(4))
                mvarIDTo = IIf(myReader.IsDBNull(5), 0, myReader.GetValue(5))
                mvarInHouse = IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6))
                mvarGuest = IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7))
                mvarReservation = IIf(myReader.IsDBNull(8), 0, myReader.GetValue(8))
                mvarMessageSubject = IIf(myReader.IsDBNull(9), "", myReader.GetValue(9))
                mvarMessage = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarComment = IIf(myReader.IsDBNull(11), "", myReader.GetValue(11))
                mvarStatus = IIf(myReader.IsDBNull(12), 0, myReader.GetValue(12))
                mvarFlagType = IIf(myReader.IsDBNull(13), 0, myReader.GetValue(13))
                mvarDateFrom = IIf(myReader.IsDBNull(14), BNH_MIN_DATE, myReader.GetValue(14))
                mvarDateTo = IIf(myReader.IsDBNull(15), BNH_MIN_DATE, myReader.GetValue(15))
                mvarDepartment = IIf(myReader.IsDBNull(16), "", myReader.GetValue(16))
                mvarNguoiGui = IIf(myReader.IsDBNull(17), "", myReader.GetValue(17))
                mvarNgayNhan = IIf(myReader.IsDBNull(18), BNH_MIN_DATE, myReader.GetValue(18))
                mvarNguoiNhan = IIf(myReader.IsDBNull(19), "", myReader.GetValue(19))
                mvarGuestName = IIf(myReader.IsDBNull(20), "", myReader.GetValue(20))
                mvarFistName = IIf(myReader.IsDBNull(21), "", myReader.GetValue(21))
                mvarRoomNo = IIf(myReader.IsDBNull(22), "", myReader.GetValue(22))
            End If
            ' With no matching row the fields keep their previous values, yet the method still
            ' reports True.
            myReader.Close()
            GetObject = True
        Catch e As Exception
            myReader.Close()
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#Region "Virtual Function"
    ''' <summary>
    ''' SQL Server twin of the OleDb reader above, with the same column-position mapping, so a
    ''' change to the column order must be made in both.
    ''' </summary>
    Private Function GetObject(ByRef myReader As SqlDataReader) As Boolean
        Try
            If myReader.Read() Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarParentMe = IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2))
                mvarNgayThang = IIf(myReader.IsDBNull(3), BNH_MIN_DATE, myReader.GetValue(3))
                mvarIDFrom = IIf(myReader.IsDBNull(4), 0, myReader.GetValue(4))
                mvarIDTo = IIf(myReader.IsDBNull(5), 0, myReader.GetValue(5))
                mvarInHouse = IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6))
                mvarGuest = IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7))
                mvarReservation = IIf(myReader.IsDBNull(8), 0, myReader.GetValue(8))
                mvarMessageSubject = IIf(myReader.IsDBNull(9), "", myReader.GetValue(9))
                mvarMessage = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarComment = IIf(myReader.IsDBNull(11), "", myReader.GetValue(11))
                mvarStatus = IIf(myReader.IsDBNull(12), 0, myReader.GetValue(12))
                mvarFlagType = IIf(myReader.IsDBNull(13), 0, myReader.GetValue(13))
                mvarDateFrom = IIf(myReader.IsDBNull(14), BNH_MIN_DATE, myReader.GetValue(14))
                mvarDateTo = IIf(myReader.IsDBNull(15), BNH_MIN_DATE, myReader.GetValue(15))
                mvarDepartment = IIf(myReader.IsDBNull(16), "", myReader.GetValue(16))
                mvarNguoiGui = IIf(myReader.IsDBNull(17), "", myReader.GetValue(17))
                mvarNgayNhan = IIf(myReader.IsDBNull(18), BNH_MIN_DATE, myReader.GetValue(18))
                mvarNguoiNhan = IIf(myReader.IsDBNull(19), "", myReader.GetValue(19))

                mvarGuestName = IIf(myReader.IsDBNull(20), "", myReader.GetValue(20))
                mvarFistName = IIf(myReader.IsDBNull(21), "", myReader.GetValue(21))
                mvarRoomNo = IIf(myReader.IsDBNull(22), "", myReader.GetValue(22))
            End If
            myReader.Close()
            GetObject = True
        Catch e As Exception
            myReader.Close()
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    '-----------------------------------------
    ' Load Object
    '-----------------------------------------
    Public Overrides Function Load() As Boolean
        Dim oCmd As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        Try
            oCmd.CommandText = Me.TableName + "_Load"
            oCmd.Connection = Me.DBWork
            oCmd.Parameters.AddWithValue("@mvarID", mvarID)
            oCmd.CommandType = CommandType.StoredProcedure
            myReader = oCmd.ExecuteReader()
            ' GetObject closes the reader itself, so nothing here has to close it.
            If Not GetObject(myReader) Then Exit Function
            myReader = Nothing
            oCmd = Nothing
            Load = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
    End Function
#End Region

    ''' <summary>
    ''' OleDb version of Load over ACCWork, running the same _Load procedure name with the same ID
    ''' parameter.
    ''' </summary>
    Public Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
        Dim oCmd As New System.Data.OleDb.OleDbCommand
        Dim myReader As System.Data.OleDb.OleDbDataReader
        Try
            oCmd.CommandText = Me.TableName + "_Load"
            oCmd.Connection = Me.ACCWork
            oCmd.Parameters.AddWithValue("@mvarID", mvarID)
            oCmd.CommandType = CommandType.StoredProcedure
            myReader = oCmd.ExecuteReader()

            If Not Me.GetObject(myReader, True) Then Exit Function
            myReader = Nothing
            oCmd = Nothing
            Return True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
    End Function
    '-----------------------------------------
    ' Save object, virtual function
    '-----------------------------------------
#Region "Virtual function"
    Public Overrides Function Save() As Boolean
        Dim oCmd As SqlClient.SqlCommand
        oCmd = New SqlClient.SqlCommand
        '-----------------------------------------
        ' Check to see if object is New or Existing record
        '-----------------------------------------
        If Me.mvarID = 0 Then
            oCmd.CommandText = Me.TableName + "_Insert"
            oCmd.Parameters.AddWithValue("@mvarID", Me.mvarID)
            ' On insert, @mvarID is declared as an output parameter so the procedure can hand back
            ' the new key.
            oCmd.Parameters("@mvarID").Direction = ParameterDirection.Output
        Else
            oCmd.Parameters.AddWithValue("@mvarID", Me.mvarID)
            oCmd.CommandText = Me.TableName + "_Update"
        End If

        ' The connection from DBWork is used as given; this method never opens or closes it.
        oCmd.Connection = Me.DBWork
        oCmd.CommandType = CommandType.StoredProcedure
        oCmd.Parameters.AddWithValue("@mvarParent", Me.mvarParent)
        oCmd.Parameters.AddWithValue("@mvarParentMe", Me.mvarParentMe)
        oCmd.Parameters.AddWithValue("@mvarNgayThang", Me.mvarNgayThang)
        oCmd.Parameters.AddWithValue("@mvarIDFrom", Me.mvarIDFrom)
        oCmd.Parameters.AddWithValue("@mvarIDTo", Me.mvarIDTo)
        oCmd.Parameters.AddWithValue("@mvarInHouse", Me.mvarInHouse)
        oCmd.Parameters.AddWithValue("@mvarGuest", Me.mvarGuest)
        oCmd.Parameters.AddWithValue("@mvarReservation", Me.mvarReservation)
        oCmd.Parameters.AddWithValue("@mvarMessageSubject", Me.mvarMessageSubject)
        oCmd.Parameters.AddWithValue("@mvarMessage", Me.mvarMessage)
        oCmd.Parameters.AddWithValue("@mvarComment", Me.mvarComment)
        oCmd.Parameters.AddWithValue("@mvarStatus", Me.mvarStatus)
        oCmd.Parameters.AddWithValue("@mvarFlagType", Me.mvarFlagType)
        oCmd.Parameters.AddWithValue("@mvarDateFrom", Me.mvarDateFrom)
        oCmd.Parameters.AddWithValue("@mvarDateTo", Me.mvarDateTo)
        oCmd.Parameters.AddWithValue("@mvarDepartment", Me.mvarDepartment)
        oCmd.Parameters.AddWithValue("@mvarNguoiGui", Me.mvarNguoiGui)
        oCmd.Parameters.AddWithValue("@mvarNgayNhan", Me.mvarNgayNhan)
        oCmd.Parameters.AddWithValue("@mvarNguoiNhan", Me.mvarNguoiNhan)
        Try
            oCmd.ExecuteNonQuery()
            ' Copies the generated key back only after a successful insert, which later Delete and
            ' Update calls rely on.
            If Me.mvarID = 0 Then Me.mvarID = oCmd.Parameters("@mvarID").Value
            Save = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try
        oCmd = Nothing
    End Function
    Public Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Dim oCmd As System.Data.OleDb.OleDbCommand
        oCmd = New System.Data.OleDb.OleDbCommand
        '-----------------------------------------
        ' Check to see if Me.object is New or Existing record
        '-----------------------------------------
        If Me.mvarID = 0 Then
            oCmd.CommandText = Me.TableName + "_Insert"
        Else
            ' Adding @mvarID before the other parameters puts it first on an update.
            oCmd.Parameters.AddWithValue("@mvarID", Me.mvarID)
            oCmd.CommandText = Me.TableName + "_Update"
        End If

        oCmd.Connection = Me.ACCWork
        oCmd.CommandType = CommandType.StoredProcedure
        oCmd.Parameters.AddWithValue("@mvarParent", Me.mvarParent)
        oCmd.Parameters.AddWithValue("@mvarParentMe", Me.mvarParentMe)
        oCmd.Parameters.AddWithValue("@mvarNgayThang", Me.mvarNgayThang)
        oCmd.Parameters.AddWithValue("@mvarIDFrom", Me.mvarIDFrom)
        oCmd.Parameters.AddWithValue("@mvarIDTo", Me.mvarIDTo)
        oCmd.Parameters.AddWithValue("@mvarInHouse", Me.mvarInHouse)
        oCmd.Parameters.AddWithValue("@mvarGuest", Me.mvarGuest)
        oCmd.Parameters.AddWithValue("@mvarReservation", Me.mvarReservation)
        oCmd.Parameters.AddWithValue("@mvarMessageSubject", Me.mvarMessageSubject)
        oCmd.Parameters.AddWithValue("@mvarMessage", Me.mvarMessage)
        oCmd.Parameters.AddWithValue("@mvarComment", Me.mvarComment)
        oCmd.Parameters.AddWithValue("@mvarStatus", Me.mvarStatus)
        oCmd.Parameters.AddWithValue("@mvarFlagType", Me.mvarFlagType)
        Try
            oCmd.ExecuteNonQuery()
            If Me.mvarID = 0 Then
                Dim myCmd As New System.Data.OleDb.OleDbCommand
                myCmd.Connection = ACCWork
                ' @@IDENTITY returns the last identity value generated on this connection, so the
                ' query must run on ACCWork right after the insert.
                myCmd.CommandText = "SELECT @@IDENTITY "
                Try
                    mvarID = myCmd.ExecuteScalar
                    myCmd = Nothing
                Catch e As Exception
                    myCmd = Nothing
                    ' If the ID cannot be read, a message is shown and mvarID stays 0, but the
                    ' outer result is still True because the insert itself succeeded.
                    MessageBox.Show(e.Message.ToString + "Can't get object's ID after inserted to database", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
            Save = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try
        oCmd = Nothing
    End Function
#End Region
#Region "Control Event Management"
    ''' <summary>
    ''' Enables OK as soon as any watched box holds non-blank text after trimming; nothing here
    ''' disables it again. The sender's members are reached by late binding.
    ''' </summary>
    Private Sub txt_KeyChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParentMe.TextChanged, txtNgayThang.TextChanged, txtIDFrom.TextChanged, txtIDTo.TextChanged, txtMessageSubject.TextChanged, txtMessage.TextChanged, txtComment.TextChanged, txtStatus.TextChanged, txtFlagType.TextChanged
        If sender.text.trim <> "" Then cmdOK.Enabled = True
    End Sub
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtParentMe.KeyDown, txtNgayThang.KeyDown, txtIDFrom.KeyDown, txtIDTo.KeyDown, txtMessageSubject.KeyDown, txtMessage.KeyDown, txtComment.KeyDown, txtStatus.KeyDown, txtFlagType.KeyDown
        ' Turns Enter into Tab so the user moves to the next control in tab order instead of the
        ' key reaching the box.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub
    Private Sub txt_Hilight(ByVal sender As Object, ByVal e As EventArgs) Handles txtParentMe.GotFocus, txtNgayThang.GotFocus, txtIDFrom.GotFocus, txtIDTo.GotFocus, txtMessageSubject.GotFocus, txtMessage.GotFocus, txtComment.GotFocus, txtStatus.GotFocus, txtFlagType.GotFocus
        ' Colours only editable boxes, so read-only fields keep their look when they get focus.
        If Not sender.ReadOnly Then sender.BackColor = Color.Yellow
    End Sub
    Private Sub txt_UnHilight(ByVal sender As Object, ByVal e As EventArgs) Handles txtParentMe.LostFocus, txtNgayThang.LostFocus, txtIDFrom.LostFocus, txtIDTo.LostFocus, txtMessageSubject.LostFocus, txtMessage.LostFocus, txtComment.LostFocus, txtStatus.LostFocus, txtFlagType.LostFocus
        If Not sender.ReadOnly Then sender.BackColor = Color.White
    End Sub
#End Region
    ''' <summary>
    ''' Swallows any key press that BNHDataLibrary.IsNumber rejects by marking it handled, so the
    ''' box never receives it.
    ''' </summary>
    Private Sub Check_NumberData(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtParentMe.KeyPress, txtIDFrom.KeyPress, txtIDTo.KeyPress, txtStatus.KeyPress, txtFlagType.KeyPress
        If Not BNHDataLibrary.IsNumber(e) Then e.Handled = True
    End Sub
#Region "Others Function"
    ''' <summary>
    ''' Accepts either a ListView, where it appends a new row, or an existing ListViewItem that it
    ''' overwrites. The number of columns picks which fields are shown, and Tag holds this object so
    ''' a selected row maps back to it.
    ''' </summary>
    Public Function ShowToListView(ByRef Lv As Object) As Boolean
        Try
            Dim myLv As ListView
            Dim myItem As ListViewItem
            If TypeOf Lv Is ListView Then
                myLv = Lv
                myItem = myLv.Items.Add("")
                ' Loops from 1 to the column count, which adds one subitem per column on top of
                ' the item's own text, enough for every index used below.
                For index As Integer = 1 To myLv.Columns.Count
                    myItem.SubItems.Add("")
                Next
            Else
                ' A bare item must already belong to a ListView, because .ListView.Columns is read
                ' next; otherwise the error is shown and the method returns False.
                myItem = Lv
            End If
            With myItem
                .Tag = Me
                ' Layouts with 1 to 4 columns show the date, subject, message and comment
                ' cumulatively. The 6-column layout shows the date range, department, NguoiGui,
                ' message and status text, and any other count sets only Tag.
                Select Case .ListView.Columns.Count
                    Case 1
                        .Text = Me.mvarNgayThang
                    Case 2
                        .Text = Me.mvarNgayThang
                        .SubItems(1).Text = Me.mvarMessageSubject
                    Case 3
                        .Text = Me.mvarNgayThang
                        .SubItems(1).Text = Me.mvarMessageSubject
                        .SubItems(2).Text = Me.mvarMessage
                    Case 4
                        .Text = Me.mvarNgayThang
                        .SubItems(1).Text = Me.mvarMessageSubject
                        .SubItems(2).Text = Me.mvarMessage
                        .SubItems(3).Text = Me.mvarComment
                    ' For example, a six-column list gets DateFrom without its time in the first
                    ' column and StatusShow, such as "Unresolved", in the last.
                    Case 6
                        .Text = Me.mvarDateFrom.Date
                        .SubItems(1).Text = Me.mvarDepartment.Trim
                        .SubItems(2).Text = Me.mvarDateTo
                        .SubItems(3).Text = Me.mvarNguoiGui
                        .SubItems(4).Text = Me.mvarMessage
                        .SubItems(5).Text = Me.StatusShow
                End Select

            End With
            myItem = Nothing
            myLv = Nothing
            ShowToListView = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Same layouts as above, but refreshes the existing row at index nPos, which must exist and
    ''' already have enough subitems for the column count.
    ''' </summary>
    Public Function ShowToListView(ByRef Lv As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim myLv As ListView
            Dim myItem As ListViewItem
            If TypeOf Lv Is ListView Then
                myLv = Lv
                myItem = myLv.Items(nPos)
            Else
                myItem = Lv
            End If
            With myItem
                .Tag = Me
                Select Case .ListView.Columns.Count
                    Case 1
                        .Text = Me.mvarNgayThang
                    Case 2
                        .Text = Me.mvarNgayThang
                        .SubItems(1).Text = Me.mvarMessageSubject
                    Case 3
                        .Text = Me.mvarNgayThang
                        .SubItems(1).Text = Me.mvarMessageSubject
                        .SubItems(2).Text = Me.mvarMessage
                    Case 4
                        .Text = Me.mvarNgayThang
                        .SubItems(1).Text = Me.mvarMessageSubject
                        .SubItems(2).Text = Me.mvarMessage
                        .SubItems(3).Text = Me.mvarComment
                    Case 6
                        .Text = Me.mvarDateFrom.Date
                        .SubItems(1).Text = Me.mvarDepartment.Trim
                        .SubItems(2).Text = Me.mvarDateTo
                        .SubItems(3).Text = Me.mvarNguoiGui
                        .SubItems(4).Text = Me.mvarMessage
                        .SubItems(5).Text = Me.StatusShow
                End Select

            End With
            myItem = Nothing
            myLv = Nothing
            ShowToListView = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
    End Function
    '-----------------------------------------
    ' Copy a object to a new one with new ID = 0 and it can be saved optionally 
    '-----------------------------------------
    Public Function Copy(Optional ByVal IsAccess As Boolean = False, Optional ByVal IsSave As Boolean = False) As BFOTracerMessage
        Try
            Copy = Me.MemberwiseClone()
            Copy.ID = 0
            If IsSave Then
                If IsAccess = False Then
                    ' After an insert, Save writes the new key into the copy, so the original
                    ' keeps its own ID.
                    Copy.Save()
                Else
                    Copy.Save(True)
                End If
            End If
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try

    End Function
    '-----------------------------------------
    ' Delete object from database
    '-----------------------------------------
#Region "Virtual Function"
    ''' <summary>
    ''' An unsaved object (ID 0) counts as deleted without any database call.
    ''' </summary>
    Public Overrides Function Delete() As Boolean
        Dim oCmd As New SqlClient.SqlCommand
        If mvarID = 0 Then Delete = True : Exit Function
        oCmd.CommandText = Me.TableName + "_Delete"
        oCmd.Connection = Me.DBWork
        oCmd.CommandType = CommandType.StoredProcedure
        oCmd.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            oCmd.ExecuteNonQuery()
            Delete = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
        oCmd = Nothing
    End Function
#End Region
    ''' <summary>
    ''' OleDb version of Delete with the same rule for ID 0.
    ''' </summary>
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Dim oCmd As New System.Data.OleDb.OleDbCommand
        If mvarID = 0 Then Delete = True : Exit Function
        oCmd.CommandText = Me.TableName + "_Delete"
        oCmd.Connection = Me.ACCWork
        oCmd.CommandType = CommandType.StoredProcedure
        oCmd.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            oCmd.ExecuteNonQuery()
            Delete = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete = False
            Exit Function
        End Try
        oCmd = Nothing
    End Function
    '-----------------------------------------
    ' Delete object from database
    '-----------------------------------------
#Region "Virtual Function"
    ''' <summary>
    ''' Deletes all rows sharing this object's mvarParent through the _Delete_ByParent procedure. It
    ''' skips the call and returns True when this object's own ID is 0, even though the delete is
    ''' keyed on the parent.
    ''' </summary>
    Public Function DeleteByParent() As Boolean
        Dim oCmd As New SqlClient.SqlCommand
        If mvarID = 0 Then Return True
        oCmd.CommandText = Me.TableName + "_Delete_ByParent"
        oCmd.Connection = Me.DBWork
        oCmd.CommandType = CommandType.StoredProcedure
        oCmd.Parameters.AddWithValue("@mvarParent", mvarParent)
        Try
            oCmd.ExecuteNonQuery()
            DeleteByParent = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
        oCmd = Nothing
    End Function
#End Region
    ''' <summary>
    ''' OleDb version of DeleteByParent with the same early return for ID 0.
    ''' </summary>
    Public Function DeleteByParent(ByRef IsAccess As Boolean) As Boolean
        Dim oCmd As New System.Data.OleDb.OleDbCommand
        If mvarID = 0 Then Return True
        oCmd.CommandText = Me.TableName + "_Delete_ByParent"
        oCmd.Connection = Me.ACCWork
        oCmd.CommandType = CommandType.StoredProcedure
        oCmd.Parameters.AddWithValue("@mvarParent", mvarParent)
        Try
            oCmd.ExecuteNonQuery()
            DeleteByParent = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DeleteByParent = False
            Exit Function
        End Try
        oCmd = Nothing
    End Function
    ''' <summary>
    ''' Marks the message as read (shown as resolved) both in memory and in the database, recording
    ''' mvarNguoiNhan, which should be set before the call. The in-memory status changes even if the
    ''' procedure call fails.
    ''' </summary>
    Public Function UpdateResolved() As Boolean
        Dim oCmd As New SqlClient.SqlCommand
        Me.mvarStatus = BFOMessage.TypeStatusMessage.Read
        oCmd.Parameters.AddWithValue("@mvarID", Me.mvarID)
        oCmd.Parameters.AddWithValue("@mvarStatus", Me.mvarStatus)
        oCmd.Parameters.AddWithValue("@mvarNguoiNhan", Me.mvarNguoiNhan)
        ' The procedure name is fixed here rather than built from TableName, so a table name given
        ' to the constructor does not affect this call.
        oCmd.CommandText = "DATA_FOTracerMessage_UpdateResolved"
        oCmd.Connection = Me.DBWork
        oCmd.CommandType = CommandType.StoredProcedure
        Try
            oCmd.ExecuteNonQuery()
            UpdateResolved = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
        oCmd = Nothing
    End Function
#End Region
#End Region

#Region "Property Read and Write"
    '-----------------------------------------
    ' Set & Get properties
    '-----------------------------------------
    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property
    Public Property Parent() As Integer
        Get
            Parent = mvarParent
        End Get
        Set(ByVal Value As Integer)
            mvarParent = Value
        End Set
    End Property
    Public Property ParentMe() As Integer
        Get
            ParentMe = mvarParentMe
        End Get
        Set(ByVal Value As Integer)
            mvarParentMe = Value
        End Set
    End Property
    Public Property NgayThang() As Date
        Get
            NgayThang = mvarNgayThang
        End Get
        Set(ByVal Value As Date)
            mvarNgayThang = Value
        End Set
    End Property
    Public Property IDFrom() As Integer
        Get
            IDFrom = mvarIDFrom
        End Get
        Set(ByVal Value As Integer)
            mvarIDFrom = Value
        End Set
    End Property
    Public Property IDTo() As Integer
        Get
            IDTo = mvarIDTo
        End Get
        Set(ByVal Value As Integer)
            mvarIDTo = Value
        End Set
    End Property
    Public Property InHouse() As Integer
        Get
            InHouse = mvarInHouse
        End Get
        Set(ByVal Value As Integer)
            mvarInHouse = Value
        End Set
    End Property
    Public Property Guest() As Integer
        Get
            Guest = mvarGuest
        End Get
        Set(ByVal Value As Integer)
            mvarGuest = Value
        End Set
    End Property
    Public Property Reservation() As Integer
        Get
            Reservation = mvarReservation
        End Get
        Set(ByVal Value As Integer)
            mvarReservation = Value
        End Set
    End Property
    Public Property MessageSubject() As String
        Get
            MessageSubject = mvarMessageSubject
        End Get
        Set(ByVal Value As String)
            mvarMessageSubject = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Message = mvarMessage
        End Get
        Set(ByVal Value As String)
            mvarMessage = Value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Comment = mvarComment
        End Get
        Set(ByVal Value As String)
            mvarComment = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing this changes the text returned by StatusShow; BFOMessage.TypeStatusMessage values
    ''' outside Read, Reply and Unread make it return Nothing.
    ''' </summary>
    Public Property Status() As BFOMessage.TypeStatusMessage
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As BFOMessage.TypeStatusMessage)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the TypeTracer enum declared above; the value is stored as its integer.
    ''' </summary>
    Public Property FlagType() As BFOTracerMessage.TypeTracer
        Get
            FlagType = mvarFlagType
        End Get
        Set(ByVal Value As BFOTracerMessage.TypeTracer)
            mvarFlagType = Value
        End Set
    End Property
    ''' <summary>
    ''' DateFrom and DateTo are saved only by the SQL Server Save and are shown in the six-column
    ''' ListView layout.
    ''' </summary>
    Public Property DateFrom() As Date
        Get
            DateFrom = mvarDateFrom
        End Get
        Set(ByVal Value As Date)
            mvarDateFrom = Value
        End Set
    End Property
    Public Property DateTo() As Date
        Get
            DateTo = mvarDateTo
        End Get
        Set(ByVal Value As Date)
            mvarDateTo = Value
        End Set
    End Property
    Public Property Department() As String
        Get
            Department = mvarDepartment
        End Get
        Set(ByVal Value As String)
            mvarDepartment = Value
        End Set
    End Property
    Public Property NguoiGui() As String
        Get
            NguoiGui = mvarNguoiGui
        End Get
        Set(ByVal Value As String)
            mvarNguoiGui = Value
        End Set
    End Property
    Public Property NgayNhan() As Date
        Get
            NgayNhan = mvarNgayNhan
        End Get
        Set(ByVal Value As Date)
            mvarNgayNhan = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by UpdateResolved and by StatusShow, which shows it after "Resolved by".
    ''' </summary>
    Public Property NguoiNhan() As String
        Get
            NguoiNhan = mvarNguoiNhan
        End Get
        Set(ByVal Value As String)
            mvarNguoiNhan = Value
        End Set
    End Property
#End Region

End Class
