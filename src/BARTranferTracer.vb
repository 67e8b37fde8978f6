' Maps one row of the DATA_ARTranferTracer table, or of another table named at construction, to an
' object. It reads and writes that row through stored procedures named TableName plus _Load,
' _Insert, _Update, _Delete and _Delete_ByParent. Each operation has a SQL Server form that uses
' DBWork and an OLE DB form, chosen by the IsAccess overload, that uses ACCWork. Load hands its
' open reader to GetObject, which fills the fields by column position and then loads the linked
' user record. Save chooses insert or update from whether ID is 0 and, on SQL Server, may log the
' action. Errors are shown in a message box rather than rethrown, and the Boolean result reports
' success.
Imports BLData60
Imports ZENLETEC_SECURYTY05
Imports BSHotelSercurity

Public Class BARTranferTracer
    Inherits ZENLETECBaseDataClass


    ''' <summary>
    ''' Shared across every instance: each constructor and each Copy call bumps it, so it counts
    ''' objects made in this process, not rows.
    ''' </summary>
    Private Shared mvarCount As Integer
    ''' <summary>
    ''' Sequence number this instance took from mvarCount when it was created; for example, the
    ''' third object built gets 3. Count exposes it read-only.
    ''' </summary>
    Private mvarCountMe As Integer
    ''' <summary>
    ''' When True, which is the default, a successful SQL Server Save also writes an action-log
    ''' entry; the OLE DB Save never reads this flag.
    ''' </summary>
    Private mvarIsSpyAction As Boolean = True
    ''' <summary>
    ''' Only stored and returned by its property; no method in this class reads it.
    ''' </summary>
    Private mvarReportFileName As String
    Public ReadOnly Property Count() As Integer
        Get

            Count = mvarCountMe
        End Get
    End Property
    Public Property IsSpyAction() As Boolean
        Get
            IsSpyAction = mvarIsSpyAction
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSpyAction = Value
        End Set
    End Property
    Public Property ReportFileName() As String
        Get
            ReportFileName = mvarReportFileName
        End Get
        Set(ByVal Value As String)
            mvarReportFileName = Value
        End Set
    End Property
    '################################################################
    Private Function GetObject(ByRef myReader As OleDb.OleDbDataReader, ByRef IsAccess As Boolean) As Boolean
        ' Expects the reader's columns in the order ID, Parent, NgayThang, user ID, TGTN, GhiChu,
        ' and maps a null to 0, ZENLETEC_MIN_DATE or an empty string. Only the first row is read.
        ' If Read finds no row, the fields keep their previous values and the method still returns
        ' True; it returns False only when an exception is caught.
        Try
            If myReader.Read Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarNgayThang = IIf(myReader.IsDBNull(2), ZENLETEC_MIN_DATE, myReader.GetValue(2))
                mvarNguoiDung.ID = IIf(myReader.IsDBNull(3), 0, myReader.GetValue(3))

                mvarTGTN = IIf(myReader.IsDBNull(4), ZENLETEC_MIN_DATE, myReader.GetValue(4))
                mvarGhiChu = IIf(myReader.IsDBNull(5), "", myReader.GetValue(5))

            End If
            ' The reader is closed before the linked user is loaded on the connection handed to it
            ' below.
            myReader.Close()
            mvarNguoiDung.ACCWork = Me.ACCWork
            mvarNguoiDung.DataIOMethod = Me.DataIOMethod
            ' Loads the user by the ID read from column 3, so its UserName is ready for
            ' ShowToListView; the True argument selects its Access form.
            mvarNguoiDung.Load(True)
            GetObject = True
        Catch e As Exception
            myReader.Close()

            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Function GetObject(ByRef myReader As SqlClient.SqlDataReader) As Boolean
        ' SQL Server counterpart of the OLE DB reader above, with the same column order and null
        ' defaults; the user record is loaded through DBWork with the parameterless Load.
        Try
            If myReader.Read Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarNgayThang = IIf(myReader.IsDBNull(2), ZENLETEC_MIN_DATE, myReader.GetValue(2))
                mvarNguoiDung.ID = IIf(myReader.IsDBNull(3), 0, myReader.GetValue(3))

                mvarTGTN = IIf(myReader.IsDBNull(4), ZENLETEC_MIN_DATE, myReader.GetValue(4))
                mvarGhiChu = IIf(myReader.IsDBNull(5), "", myReader.GetValue(5))

            End If
            myReader.Close()
            mvarNguoiDung.DBWork = Me.DBWork
            mvarNguoiDung.DataIOMethod = Me.DataIOMethod
            mvarNguoiDung.Load()
            GetObject = True
        Catch e As Exception
            myReader.Close()

            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    '#################################################################
    Public Overrides Function Load() As Boolean
        Dim cm As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        Try

            With cm
                ' Runs TableName & _Load with the current ID, so ID must be set before calling;
                ' the results reach the fields only through GetObject.
                .CommandText = TableName & "_Load"
                .Connection = DBWork
                .Parameters.AddWithValue("@mvarID", mvarID)
                .CommandType = CommandType.StoredProcedure
                myReader = .ExecuteReader

                ' Load returns False when GetObject cannot read the row.
                If Not GetObject(myReader) Then Return False
                myReader = Nothing
            End With
            cm = Nothing
            Load = True
        Catch e As Exception

            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    Public Overloads Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
        Dim cm As New OleDb.OleDbCommand

        Dim myReader As OleDb.OleDbDataReader
        Try

            With cm
                ' Access form of Load: same procedure name and parameter, run on ACCWork, with
                ' GetObject told to load the user through the Access path.
                .CommandText = TableName & "_Load"
                .Connection = ACCWork
                .Parameters.AddWithValue("@mvarID", mvarID)
                .CommandType = CommandType.StoredProcedure
                myReader = .ExecuteReader
                If Not GetObject(myReader, True) Then Return False
                myReader = Nothing
            End With
            cm = Nothing
            Load = True
        Catch e As Exception

            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    '###################################################################
    Public Overrides Function Save() As Boolean
        Dim cm As New SqlClient.SqlCommand
        Dim blnUpdate As Boolean
        ' ID 0 means the object is not yet stored, so _Insert is called with @mvarID as an output
        ' parameter that receives the new ID; any other ID updates that row in place. @mvarID is
        ' added first in both branches.
        If mvarID = 0 Then
            'Tu tang ID
            cm.CommandText = TableName & "_Insert"
            'The danh so thu tu da tu tang
            cm.Parameters.AddWithValue("@mvarID", mvarID)
            cm.Parameters("@mvarID").Direction = ParameterDirection.Output
        Else
            ' Remembered here because an insert replaces mvarID with the new ID, so testing ID
            ' afterwards could no longer tell an insert from an update.
            blnUpdate = True
            'Write over existing row
            cm.Parameters.AddWithValue("@mvarID", mvarID)
            cm.CommandText = TableName & "_Update"
        End If
        'Thong so truyen vao store
        cm.Connection = DBWork
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.AddWithValue("@mvarParent", mvarParent)

        cm.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
        cm.Parameters.AddWithValue("@mvarNguoiDung", mvarNguoiDung.ID)

        ' mvarTGTN is passed to GetServeDate before it is bound, so the value that call leaves in
        ' the field is the one saved, not necessarily what the caller set.
        BSHSubFunctions.GetServeDate(mvarTGTN, DBWork)
        cm.Parameters.AddWithValue("@mvarTGTN", mvarTGTN)

        cm.Parameters.AddWithValue("@mvarGhiChu", mvarGhiChu)


        Try

            cm.ExecuteNonQuery()
            ' Reads back the output parameter only for inserts; for example, a new object with ID
            ' 0 that the procedure stores as row 57 ends with ID = 57, ready for later Update or
            ' Delete calls.
            If mvarID = 0 Then mvarID = cm.Parameters("@mvarID").Value
            ' Logging runs only after the write succeeded; an exception from the log's Save lands
            ' in the same Catch, so Save then returns False even though the row was written.
            If mvarIsSpyAction Then
                Dim mySpy As New BSTheoDoiHanhDong
                mySpy.DBWork = DBWork
                mySpy.DataIOMethod = DataIOMethod
                mySpy.Parent = mvarNguoiDung
                mySpy.ObjectID = mvarID


                If blnUpdate Then
                    mySpy.ActionID = CodeOfActionLogging.Update
                Else
                    mySpy.ActionID = CodeOfActionLogging.Insert
                End If
                mySpy.TableID = 103
                ' The log entry's date is also filled through GetServeDate on DBWork before that
                ' entry is saved.
                BSHSubFunctions.GetServeDate(mySpy.NgayThang, DBWork)
                mySpy.Save()
            End If
            Save = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try
        cm = Nothing
    End Function

    Public Overloads Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Dim cm As New OleDb.OleDbCommand
        ' OLE DB form: no output parameter is used on insert, so the new ID is fetched afterwards,
        ' and IsSpyAction is not checked, so no log entry is written.
        If mvarID = 0 Then
            'Tu tang ID
            cm.CommandText = TableName & "_Insert"
        Else
            'Write over existing row
            cm.Parameters.AddWithValue("@mvarID", mvarID)
            cm.CommandText = TableName & "_Update"
        End If
        'Thong so truyen vao store
        cm.Connection = ACCWork
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.AddWithValue("@mvarParent", mvarParent)

        cm.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
        cm.Parameters.AddWithValue("@mvarNguoiDung", mvarNguoiDung.ID)

        BSHSubFunctions.GetServeDate(mvarTGTN, DBWork)
        cm.Parameters.AddWithValue("@mvarTGTN", mvarTGTN)

        cm.Parameters.AddWithValue("@mvarGhiChu", mvarGhiChu)


        Try
            cm.ExecuteNonQuery()
            If mvarID = 0 Then
                ''Get new ID for current object
                Dim cmID As New OleDb.OleDbCommand
                cmID.Connection = ACCWork
                ' SELECT @@IDENTITY on the same ACCWork connection returns the last identity value
                ' generated there, which is the row just inserted as long as nothing else inserted
                ' in between.
                cmID.CommandText = "SELECT @@IDENTITY "
                Try
                    mvarID = cmID.ExecuteScalar
                    cmID = Nothing
                Catch ex2 As Exception
                    cmID = Nothing
                    ' Failure to read the new ID is reported but not treated as a failed save: ID
                    ' stays 0 and Save still returns True.
                    MessageBox.Show(ex2.Message.ToString & "Can't get object's ID after inserted to database", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If
            Save = True
        Catch e As Exception

            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try
        cm = Nothing
    End Function
    '###################################################################
    Public Sub New()

        MyBase.New()
        ' Each new object takes the next shared count as its own number.
        mvarCount = mvarCount + 1
        mvarCountMe = mvarCount
        TableName = "DATA_ARTranferTracer"
    End Sub
    '###################################################################
    Public Sub New(ByVal Table As String)
        MyBase.New()
        mvarCount = mvarCount + 1
        mvarCountMe = mvarCount
        TableName = "DATA_ARTranferTracer"
        ' Replaces the default table name, so the same mapping runs against another table whose
        ' procedures follow the same naming.
        TableName = Table
    End Sub
    ''' <summary>
    ''' 0 marks an object not yet stored; Save, Delete and Copy all branch on that value.
    ''' </summary>
    Private mvarID As Integer 'local copy
    'Số thứ tự do CSDL tu động tạ ra

    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property

    Private mvarParent As Integer 'local copy
    'Nhóm luôn
    Public Property Parent() As Integer
        Get
            Parent = mvarParent
        End Get
        Set(ByVal Value As Integer)
            mvarParent = Value
        End Set
    End Property

    ''' <summary>
    ''' Dates default to ZENLETEC_MIN_DATE, the same value GetObject uses for a null column.
    ''' </summary>
    Private mvarNgayThang As Date = ZENLETEC_MIN_DATE 'local copy
    Public Property NgayThang() As Date
        Get
            NgayThang = mvarNgayThang
        End Get
        Set(ByVal Value As Date)
            mvarNgayThang = Value
        End Set
    End Property
    ''' <summary>
    ''' Created with each instance so GetObject can assign its ID directly; Copy leaves the original
    ''' and the clone sharing this same object.
    ''' </summary>
    Private mvarNguoiDung As New BSNguoiDung
    Public Property NguoiDung() As BSNguoiDung
        Get
            NguoiDung = mvarNguoiDung
        End Get
        Set(ByVal Value As BSNguoiDung)
            mvarNguoiDung = Value
        End Set
    End Property

    Private mvarTGTN As Date = ZENLETEC_MIN_DATE 'local copy
    Public Property TGTN() As Date
        Get
            TGTN = mvarTGTN
        End Get
        Set(ByVal Value As Date)
            mvarTGTN = Value
        End Set
    End Property

    Private mvarGhiChu As String = "" 'local copy
    Public Property GhiChu() As String
        Get
            GhiChu = mvarGhiChu
        End Get
        Set(ByVal Value As String)
            mvarGhiChu = Value
        End Set
    End Property

    '###################################################################
    Public Function ShowToListView(ByRef Lv As Object) As Boolean
        ' Accepts either a ListView, to which a new row is appended, or a ListViewItem, which is
        ' overwritten; any other type fails the cast, the error is shown and False is returned.
        Try

            Dim myListView As ListView
            Dim it As ListViewItem
            Dim ColIndex As Integer
            If TypeOf (Lv) Is ListView Then
                myListView = Lv
                With myListView
                    it = .Items.Add("")
                    ' Adds one sub-item per column. SubItems already holds the item itself at
                    ' index 0, so a three-column list gets four entries, enough for indexes 1 and
                    ' 2 below.
                    For ColIndex = 1 To .Columns.Count
                        it.SubItems.Add("")
                    Next

                End With
            Else
                it = Lv
                myListView = it.ListView
            End If

            With it
                ' Tag keeps this object so callers can get it back from a selected row.
                .Tag = Me

                ' Only lists of one to three columns are filled: the item text gets the date,
                ' converted to text implicitly, index 1 the user name and index 2 the note. Any
                ' other column count leaves the row blank apart from Tag.
                Select Case myListView.Columns.Count
                    Case 1
                        .Text = mvarNgayThang
                    Case 2
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarNguoiDung.UserName
                    Case 3
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarNguoiDung.UserName
                        .SubItems(2).Text = mvarGhiChu
                End Select
            End With
            it = Nothing
            myListView = Nothing
            ShowToListView = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function ShowToListView(ByRef Lv As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim myListView As ListView
            Dim it As ListViewItem
            If TypeOf (Lv) Is ListView Then

                myListView = Lv
                With myListView
                    ' Overwrites the existing row at nPos instead of adding one; an index out of
                    ' range throws and is reported like any other error.
                    it = .Items(nPos)

                End With
            Else
                it = Lv
                myListView = it.ListView
            End If

            With it
                .Tag = Me
                Select Case myListView.Columns.Count
                    Case 1
                        .Text = mvarNgayThang
                    Case 2
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarNguoiDung.UserName
                    Case 3
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarNguoiDung.UserName
                        .SubItems(2).Text = mvarGhiChu
                End Select
            End With
            it = Nothing
            myListView = Nothing
            ShowToListView = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    '###################################################################
    Public Overloads Function Copy(Optional ByVal IsAccess As Boolean = False, Optional ByVal IsSave As Boolean = False) As BARTranferTracer

        Try
            ' MemberwiseClone copies field values only, so the clone shares the NguoiDung object
            ' with this one; the clone then gets its own count number and ID 0, so a later Save
            ' inserts a new row.
            Copy = MemberwiseClone()
            mvarCount = mvarCount + 1
            Copy.mvarCountMe = mvarCount
            Copy.ID = 0
            ' With IsSave the clone is stored at once through the SQL Server or Access path; the
            ' Save result is not checked, so the clone is returned even if storing it failed. If
            ' cloning itself throws, the function returns Nothing.
            If IsSave Then
                If IsAccess = False Then
                    Copy.Save()
                Else
                    Copy.Save(True)
                End If

            End If
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    '#################################################################
    Public Overrides Function Delete() As Boolean
        Dim myCom As New SqlClient.SqlCommand
        ' An ID of 0 has no stored row, so the call reports success without touching the database.
        If mvarID = 0 Then
            Delete = True
            Exit Function
        End If
        myCom.CommandText = TableName & "_Delete"
        myCom.Connection = DBWork
        myCom.CommandType = CommandType.StoredProcedure
        myCom.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            myCom.ExecuteNonQuery()
            Delete = True
        Catch e As Exception

            ' After the message the function exits with its default result, False.
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
        myCom = Nothing
    End Function
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Dim myCom As New OleDb.OleDbCommand
        If mvarID = 0 Then
            Delete = True
            Exit Function
        End If

        myCom.CommandText = TableName & "_Delete"
        myCom.Connection = ACCWork
        myCom.CommandType = CommandType.StoredProcedure
        myCom.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            myCom.ExecuteNonQuery()
            Delete = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete = False
            Exit Function
        End Try
        myCom = Nothing
    End Function

    '################################################################
    Public Function DeleteByParent() As Boolean

        Dim myCom As New SqlClient.SqlCommand
        ' A Parent of 0 skips the call, so an unsaved entry with Parent set still deletes
        ' its parent's rows.
        If mvarParent = 0 Then
            DeleteByParent = True
            Exit Function
        End If
        ' Removes every row sharing this Parent through _Delete_ByParent, whatever this object's
        ' own ID is.
        myCom.CommandText = TableName & "_Delete_ByParent"
        myCom.Connection = DBWork
        myCom.CommandType = CommandType.StoredProcedure
        myCom.Parameters.AddWithValue("@mvarParent", mvarParent)
        Try
            myCom.ExecuteNonQuery()
            DeleteByParent = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
        myCom = Nothing
    End Function
    Public Function DeleteByParent(ByRef IsAccess As Boolean) As Boolean

        Dim myCom As New OleDb.OleDbCommand
        ' Access form of DeleteByParent, with the same 0 guard and procedure name, run on ACCWork.
        If mvarParent = 0 Then
            DeleteByParent = True
            Exit Function
        End If
        myCom.CommandText = TableName & "_Delete_ByParent"
        myCom.Connection = ACCWork
        myCom.CommandType = CommandType.StoredProcedure
        myCom.Parameters.AddWithValue("@mvarParent", mvarParent)
        Try
            myCom.ExecuteNonQuery()
            DeleteByParent = True
        Catch e As Exception
            MessageBox.Show(e.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DeleteByParent = False
            Exit Function
        End Try
        myCom = Nothing
    End Function

    ''' <summary>
    ''' Shared, so it needs no instance: runs the fixed DATA_ARTranferTracer_LastTransfer procedure
    ''' on the given connection and reads one value. A null result leaves dValue as passed in and
    ''' still returns True; otherwise the value is assigned to dValue as a Date.
    ''' </summary>
    Public Shared Function GetLastTransfer(ByRef DBW As SqlClient.SqlConnection, ByRef dValue As Date) As Boolean
        Dim myCom As New SqlClient.SqlCommand
        Dim myVal As Object
        Try

            With myCom
                .CommandText = "DATA_ARTranferTracer_LastTransfer"
                .Connection = DBW
                .CommandType = CommandType.StoredProcedure
                Try
                    myVal = .ExecuteScalar
                    If Not IsDBNull(myVal) Then
                        dValue = myVal
                    End If

                Catch ex As Exception
                    ' When the query fails, dValue is set to the minimum date and the function
                    ' returns False.
                    dValue = ZENLETEC_MIN_DATE
                    Return False
                End Try
            End With
            myCom = Nothing
            GetLastTransfer = True
        Catch e As Exception
            dValue = ZENLETEC_MIN_DATE
            GetLastTransfer = False
        End Try
    End Function


   
End Class
