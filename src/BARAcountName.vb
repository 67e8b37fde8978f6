' Maps one account record to an object and moves it to and from the database through stored
' procedures named from TableName plus "_Load", "_Insert", "_Update", "_Delete" or
' "_Delete_ByParent". Each operation has two overloads: the parameterless one runs SqlClient
' commands on DBWork, and the one taking IsAccess runs OleDb commands on ACCWork. Load calls the
' procedure with the ID, and a private GetObject copies columns by ordinal into the fields, closes
' the reader and then loads the four linked objects by the IDs it read. Save chooses insert or
' update from whether the ID is 0, and it and Delete write an audit entry on the SqlClient path
' when IsSpyAction is set. Shared functions query by ParentMe without an instance, and errors are
' shown in a MessageBox instead of being thrown.
Imports System.Data.OleDb
Imports System.Windows.Forms
Public Class BARAcountName
#Region " Class member declarations "
    Inherits BLData60.BNHBaseDataClass
    ''' <summary>
    ''' Shared by every instance. Each constructor and Copy add one to it, and the new instance
    ''' stores the result in mvarCountMe.
    ''' </summary>
    Private Shared mvarCount As Integer
    ''' <summary>
    ''' Sequence number given to this instance when it was created. For example, the first New gives
    ''' 1, a second New gives 2, and a Copy of either then gives 3.
    ''' </summary>
    Private mvarCountMe As Integer
    Private mvarIsSpyAction As Boolean = True        'True- Theo doi hanh dong, False - khong theo doi hanh dong
    ''' <summary>
    ''' mvarID is the row key: 0 means the row is not saved yet, and it makes Save insert and Delete
    ''' do nothing. mvarParent is the key for DeleteByParent, and ParentMe is the key the shared
    ''' check functions query by.
    ''' </summary>
    Private mvarID, mvarParent, mvarParentMe As Integer
    Private mvarAccountName As String = ""
    Private mvarAccountNumber As String = ""
    ''' <summary>
    ''' Only the ID of this index object is read from and written to the row. Its other data comes
    ''' from the Load that GetObject runs on it after the row is read.
    ''' </summary>
    Private mvarAccountType As New BLData60.BLIndex(TABLE_PhanLoaiKhachHang)
    Private mvarCreditLimit As Double
    Private mvarAccountCurrentcy As New BLData60.BLIndex(TABLE_DonViTienTe)
    Private mvarContact As String = ""
    Private mvarPhone As String = ""
    Private mvarFax As String = ""
    Private mvarARAdress1 As String = ""
    Private mvarARTax As String = ""
    Private mvarIncludeBactch As Boolean
    Private mvarPermanentAccount As Boolean
    ''' <summary>
    ''' Date fields start at ZENLETEC_MIN_DATE, and GetObject puts the same value back when the
    ''' column is null, so that value is the marker for no date on both paths.
    ''' </summary>
    Private mvarLastRemiderSent As Date = ZENLETEC_MIN_DATE
    Private mvarLastReminderText As String = ""
    Private mvarNguoiDung As New BNH_SECURYTY05.BSNguoiDung
    Private mvarCapDo As Integer
    Private mvarTGTN As Date = ZENLETEC_MIN_DATE
    ''' <summary>
    ''' Stored in the row as its integer value. GetObject sets 0, which is Normal, when the column
    ''' is null, and CheckStatus returns Normal for a null or missing result.
    ''' </summary>
    Enum TypeStatus
        Normal = 0
        CashierList = 1
        BlackList = 2
    End Enum
    Private mvarStatus As TypeStatus
    Private mvarFlagType As Integer
    ''' <summary>
    ''' Paired with mvarTGTN2. Save fills both from the current mvarNguoiDung and a fresh date only
    ''' on insert, and passes them through unchanged on update.
    ''' </summary>
    Private mvarNguoiDung2 As New BNH_SECURYTY05.BSNguoiDung
    Private mvarTGTN2 As Date = ZENLETEC_MIN_DATE
    Private mvarCode As String = ""
    Private mvarCode1 As String = ""
    Private mvarStore As Double
    Private mvarStore2 As Double
    Private mvarStore3 As Integer
    Private mvarVIPCode As String = ""
#End Region
#Region " Class property Get/Set declarations "
    ''' <summary>
    ''' Returns this instance's sequence number, not the number of live instances: Copy and both
    ''' constructors each take the next value from the shared mvarCount.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = mvarCountMe
        End Get
    End Property
    ''' <summary>
    ''' Checked only by the SqlClient Save and Delete, which write an audit entry when it is True.
    ''' The OleDb overloads never read it.
    ''' </summary>
    Public Property IsSpyAction() As Boolean
        Get
            IsSpyAction = mvarIsSpyAction
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSpyAction = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only by the SqlClient GetObject, from column 30. The OleDb Load leaves it as it was,
    ''' but both Save overloads write it.
    ''' </summary>
    Private mvarEmail As String = ""
    Public Property Email() As String
        Get
            Email = mvarEmail
        End Get
        Set(ByVal Value As String)
            mvarEmail = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only by the SqlClient GetObject, from column 31, and copied into the summary by Cast.
    ''' Both Save overloads pass it to the procedure.
    ''' </summary>
    Private mvarBalance As Double
    Public Property Balance() As Double
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Double)
            mvarBalance = Value
        End Set
    End Property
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
    Public Property AccountName() As String
        Get
            AccountName = mvarAccountName
        End Get
        Set(ByVal Value As String)
            mvarAccountName = Value
        End Set
    End Property
    Public Property AccountNumber() As String
        Get
            AccountNumber = mvarAccountNumber
        End Get
        Set(ByVal Value As String)
            mvarAccountNumber = Value
        End Set
    End Property
    Public Property AccountType() As BLData60.BLIndex
        Get
            AccountType = mvarAccountType
        End Get
        Set(ByVal Value As BLData60.BLIndex)
            mvarAccountType = Value
        End Set
    End Property
    Public Property CreditLimit() As Double
        Get
            CreditLimit = mvarCreditLimit
        End Get
        Set(ByVal Value As Double)
            mvarCreditLimit = Value
        End Set
    End Property
    Public Property AccountCurrentcy() As BLData60.BLIndex
        Get
            AccountCurrentcy = mvarAccountCurrentcy
        End Get
        Set(ByVal Value As BLData60.BLIndex)
            mvarAccountCurrentcy = Value
        End Set
    End Property
    Public Property Contact() As String
        Get
            Contact = mvarContact
        End Get
        Set(ByVal Value As String)
            mvarContact = Value
        End Set
    End Property
    Public Property Phone() As String
        Get
            Phone = mvarPhone
        End Get
        Set(ByVal Value As String)
            mvarPhone = Value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Fax = mvarFax
        End Get
        Set(ByVal Value As String)
            mvarFax = Value
        End Set
    End Property
    Public Property ARAdress1() As String
        Get
            ARAdress1 = mvarARAdress1
        End Get
        Set(ByVal Value As String)
            mvarARAdress1 = Value
        End Set
    End Property
    Public Property ARTax() As String
        Get
            ARTax = mvarARTax
        End Get
        Set(ByVal Value As String)
            mvarARTax = Value
        End Set
    End Property
    Public Property IncludeBactch() As Boolean
        Get
            IncludeBactch = mvarIncludeBactch
        End Get
        Set(ByVal Value As Boolean)
            mvarIncludeBactch = Value
        End Set
    End Property
    Public Property PermanentAccount() As Boolean
        Get
            PermanentAccount = mvarPermanentAccount
        End Get
        Set(ByVal Value As Boolean)
            mvarPermanentAccount = Value
        End Set
    End Property
    Public Property LastRemiderSent() As Date
        Get
            LastRemiderSent = mvarLastRemiderSent
        End Get
        Set(ByVal Value As Date)
            mvarLastRemiderSent = Value
        End Set
    End Property
    Public Property LastReminderText() As String
        Get
            LastReminderText = mvarLastReminderText
        End Get
        Set(ByVal Value As String)
            mvarLastReminderText = Value
        End Set
    End Property
    Public Property NguoiDung() As BNH_SECURYTY05.BSNguoiDung
        Get
            NguoiDung = mvarNguoiDung
        End Get
        Set(ByVal Value As BNH_SECURYTY05.BSNguoiDung)
            mvarNguoiDung = Value
        End Set
    End Property
    Public Property CapDo() As Integer
        Get
            CapDo = mvarCapDo
        End Get
        Set(ByVal Value As Integer)
            mvarCapDo = Value
        End Set
    End Property
    Public Property TGTN() As Date
        Get
            TGTN = mvarTGTN
        End Get
        Set(ByVal Value As Date)
            mvarTGTN = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared without a type, so it returns Object. A status outside the three enum values
    ''' matches no Case and yields Nothing. For example, Status 2 gives "Black List" and Status 0
    ''' gives "".
    ''' </summary>
    Public ReadOnly Property StatusShow()
        Get
            Select Case mvarStatus
                Case TypeStatus.BlackList
                    Return "Black List"
                Case TypeStatus.CashierList
                    Return "Cashier List"
                Case TypeStatus.Normal
                    Return ""
            End Select
        End Get
    End Property
    Public Property Status() As TypeStatus
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As TypeStatus)
            mvarStatus = Value
        End Set
    End Property
    Public Property FlagType() As Integer
        Get
            FlagType = mvarFlagType
        End Get
        Set(ByVal Value As Integer)
            mvarFlagType = Value
        End Set
    End Property
    Public Property NguoiDung2() As BNH_SECURYTY05.BSNguoiDung
        Get
            NguoiDung2 = mvarNguoiDung2
        End Get
        Set(ByVal Value As BNH_SECURYTY05.BSNguoiDung)
            mvarNguoiDung2 = Value
        End Set
    End Property
    Public Property TGTN2() As Date
        Get
            TGTN2 = mvarTGTN2
        End Get
        Set(ByVal Value As Date)
            mvarTGTN2 = Value
        End Set
    End Property
    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            mvarCode = Value
        End Set
    End Property
    Public Property Code1() As String
        Get
            Code1 = mvarCode1
        End Get
        Set(ByVal Value As String)
            mvarCode1 = Value
        End Set
    End Property
    Public Property Store() As Double
        Get
            Store = mvarStore
        End Get
        Set(ByVal Value As Double)
            mvarStore = Value
        End Set
    End Property
    Public Property Store2() As Double
        Get
            Store2 = mvarStore2
        End Get
        Set(ByVal Value As Double)
            mvarStore2 = Value
        End Set
    End Property
    Public Property Store3() As Integer
        Get
            Store3 = mvarStore3
        End Get
        Set(ByVal Value As Integer)
            mvarStore3 = Value
        End Set
    End Property
    Public Property VIPCode() As String
        Get
            VIPCode = mvarVIPCode
        End Get
        Set(ByVal Value As String)
            mvarVIPCode = Value
        End Set
    End Property
#End Region
#Region "Method"

    ''' <summary>
    ''' Fills this object from the first row of an OleDb reader. It reads ordinals 0 to 29 only, so
    ''' Email and Balance keep their previous values. It returns True after the linked loads; any
    ''' exception closes the reader, shows the message and returns the default False.
    ''' </summary>
    Private Function GetObject(ByRef myReader As OleDbDataReader, ByRef IsAccess As Boolean) As Boolean
        Try
            ' Only one row is consumed. When the procedure returns no row, every field keeps its
            ' old value, but the linked objects are still loaded and True is still returned.
            If myReader.Read() Then
                ' IIf evaluates both branches, so GetValue runs even for a null column, where it
                ' returns DBNull without failing. The chosen value is then converted to the
                ' field's type, so the column order of the procedure's result must match these
                ' ordinals.
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarParentMe = IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2))
                mvarAccountName = IIf(myReader.IsDBNull(3), "", myReader.GetValue(3))
                mvarAccountNumber = IIf(myReader.IsDBNull(4), "", myReader.GetValue(4))
                mvarAccountType.ID = IIf(myReader.IsDBNull(5), 0, myReader.GetValue(5))
                mvarCreditLimit = IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6))
                mvarAccountCurrentcy.ID = IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7))
                mvarContact = IIf(myReader.IsDBNull(8), "", myReader.GetValue(8))
                mvarPhone = IIf(myReader.IsDBNull(9), "", myReader.GetValue(9))
                mvarFax = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarARAdress1 = IIf(myReader.IsDBNull(11), "", myReader.GetValue(11))
                mvarARTax = IIf(myReader.IsDBNull(12), "", myReader.GetValue(12))
                mvarIncludeBactch = IIf(myReader.IsDBNull(13), False, myReader.GetValue(13))
                mvarPermanentAccount = IIf(myReader.IsDBNull(14), False, myReader.GetValue(14))
                ' A null date column becomes ZENLETEC_MIN_DATE, the same value the field starts
                ' with.
                mvarLastRemiderSent = IIf(myReader.IsDBNull(15), ZENLETEC_MIN_DATE, myReader.GetValue(15))
                mvarLastReminderText = IIf(myReader.IsDBNull(16), "", myReader.GetValue(16))
                mvarNguoiDung.ID = IIf(myReader.IsDBNull(17), 0, myReader.GetValue(17))
                mvarCapDo = IIf(myReader.IsDBNull(18), 0, myReader.GetValue(18))
                mvarTGTN = IIf(myReader.IsDBNull(19), ZENLETEC_MIN_DATE, myReader.GetValue(19))
                ' The integer is converted to TypeStatus without a range check, so a stored value
                ' other than 0, 1 or 2 is kept, and StatusShow then returns Nothing for it.
                mvarStatus = IIf(myReader.IsDBNull(20), 0, myReader.GetValue(20))
                mvarFlagType = IIf(myReader.IsDBNull(21), 0, myReader.GetValue(21))
                mvarNguoiDung2.ID = IIf(myReader.IsDBNull(22), 0, myReader.GetValue(22))
                mvarTGTN2 = IIf(myReader.IsDBNull(23), ZENLETEC_MIN_DATE, myReader.GetValue(23))
                mvarCode = IIf(myReader.IsDBNull(24), "", myReader.GetValue(24))
                mvarCode1 = IIf(myReader.IsDBNull(25), "", myReader.GetValue(25))
                mvarStore = IIf(myReader.IsDBNull(26), 0, myReader.GetValue(26))
                mvarStore2 = IIf(myReader.IsDBNull(27), 0, myReader.GetValue(27))
                mvarStore3 = IIf(myReader.IsDBNull(28), 0, myReader.GetValue(28))
                mvarVIPCode = IIf(myReader.IsDBNull(29), "", myReader.GetValue(29))
            End If
            ' The reader must be closed before the loads below, because those loads are handed the
            ' same connection for their own commands.
            myReader.Close()
            ' Each linked object gets this object's connection and DataIOMethod before Load(True),
            ' so it reads over the same OleDb connection, using the ID just set from the row.
            mvarAccountType.ACCWork = ACCWork
            mvarAccountType.DataIOMethod = DataIOMethod
            mvarAccountType.Load(True)
            mvarAccountCurrentcy.ACCWork = ACCWork
            mvarAccountCurrentcy.DataIOMethod = DataIOMethod
            mvarAccountCurrentcy.Load(True)
            mvarNguoiDung.ACCWork = ACCWork
            mvarNguoiDung.DataIOMethod = DataIOMethod
            mvarNguoiDung.Load(True)

            mvarNguoiDung2.ACCWork = ACCWork
            mvarNguoiDung2.DataIOMethod = DataIOMethod
            mvarNguoiDung2.Load(True)

            ' Reached only when the read, the close and all four linked loads finished without an
            ' exception.
            GetObject = True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    ''' <summary>
    ''' Fills this object from the first row of a SqlClient reader. It is the same as the OleDb
    ''' version, except that it also reads Email from ordinal 30 and Balance from ordinal 31, and it
    ''' loads the linked objects through DBWork with the parameterless Load.
    ''' </summary>
    Private Function GetObject(ByRef myReader As Data.SqlClient.SqlDataReader) As Boolean
        Try
            If myReader.Read() Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarParentMe = IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2))
                mvarAccountName = IIf(myReader.IsDBNull(3), "", myReader.GetValue(3))
                mvarAccountNumber = IIf(myReader.IsDBNull(4), "", myReader.GetValue(4))
                mvarAccountType.ID = IIf(myReader.IsDBNull(5), 0, myReader.GetValue(5))
                mvarCreditLimit = IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6))
                mvarAccountCurrentcy.ID = IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7))
                mvarContact = IIf(myReader.IsDBNull(8), "", myReader.GetValue(8))
                mvarPhone = IIf(myReader.IsDBNull(9), "", myReader.GetValue(9))
                mvarFax = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarARAdress1 = IIf(myReader.IsDBNull(11), "", myReader.GetValue(11))
                mvarARTax = IIf(myReader.IsDBNull(12), "", myReader.GetValue(12))
                mvarIncludeBactch = IIf(myReader.IsDBNull(13), False, myReader.GetValue(13))
                mvarPermanentAccount = IIf(myReader.IsDBNull(14), False, myReader.GetValue(14))
                mvarLastRemiderSent = IIf(myReader.IsDBNull(15), ZENLETEC_MIN_DATE, myReader.GetValue(15))
                mvarLastReminderText = IIf(myReader.IsDBNull(16), "", myReader.GetValue(16))
                mvarNguoiDung.ID = IIf(myReader.IsDBNull(17), 0, myReader.GetValue(17))
                mvarCapDo = IIf(myReader.IsDBNull(18), 0, myReader.GetValue(18))
                mvarTGTN = IIf(myReader.IsDBNull(19), ZENLETEC_MIN_DATE, myReader.GetValue(19))
                mvarStatus = IIf(myReader.IsDBNull(20), 0, myReader.GetValue(20))
                mvarFlagType = IIf(myReader.IsDBNull(21), 0, myReader.GetValue(21))
                mvarNguoiDung2.ID = IIf(myReader.IsDBNull(22), 0, myReader.GetValue(22))
                mvarTGTN2 = IIf(myReader.IsDBNull(23), ZENLETEC_MIN_DATE, myReader.GetValue(23))
                mvarCode = IIf(myReader.IsDBNull(24), "", myReader.GetValue(24))
                mvarCode1 = IIf(myReader.IsDBNull(25), "", myReader.GetValue(25))
                mvarStore = IIf(myReader.IsDBNull(26), 0, myReader.GetValue(26))
                mvarStore2 = IIf(myReader.IsDBNull(27), 0, myReader.GetValue(27))
                mvarStore3 = IIf(myReader.IsDBNull(28), 0, myReader.GetValue(28))
                mvarVIPCode = IIf(myReader.IsDBNull(29), "", myReader.GetValue(29))
                ' Columns 30 and 31 exist only in the SqlClient result, so the _Load procedure
                ' this path calls must return at least 32 columns in this order.
                mvarEmail = IIf(myReader.IsDBNull(30), "", myReader.GetValue(30))
                mvarBalance = IIf(myReader.IsDBNull(31), 0, myReader.GetValue(31))
            End If
            ' Closing first frees DBWork. Without multiple active result sets, a SqlConnection
            ' with an open reader rejects the commands that the four Load calls below would run.
            myReader.Close()
            mvarAccountType.DBWork = DBWork
            mvarAccountType.DataIOMethod = DataIOMethod
            mvarAccountType.Load()
            mvarAccountCurrentcy.DBWork = DBWork
            mvarAccountCurrentcy.DataIOMethod = DataIOMethod
            mvarAccountCurrentcy.Load()
            mvarNguoiDung.DBWork = DBWork
            mvarNguoiDung.DataIOMethod = DataIOMethod
            mvarNguoiDung.Load()
            mvarNguoiDung2.DBWork = DBWork
            mvarNguoiDung2.DataIOMethod = DataIOMethod
            mvarNguoiDung2.Load()
            GetObject = True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    ''' <summary>
    ''' mvarID must be set before calling. Returns True even when no row matched, and False when
    ''' GetObject cannot read the row.
    ''' </summary>
    Public Overloads Overrides Function Load() As Boolean
        Dim mySqlConnect As New SqlClient.SqlCommand
        Try
            Dim myReader As SqlClient.SqlDataReader
            ' The procedure name is built from TableName, so an instance made with New(Table)
            ' calls that table's procedure, for example Table & "_Load".
            mySqlConnect.CommandText = Me.TableName & "_Load"
            mySqlConnect.Connection = Me.DBWork
            mySqlConnect.Parameters.AddWithValue("@mvarID", mvarID)
            mySqlConnect.CommandType = CommandType.StoredProcedure
            myReader = mySqlConnect.ExecuteReader
            ' Returns False when GetObject reports an exception. An exception thrown here instead
            ' shows a message and leaves Load at its default False.
            If Not GetObject(myReader) Then Return False
            myReader = Nothing
            mySqlConnect = Nothing
            Load = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function

    ''' <summary>
    ''' The OleDb counterpart of Load: it runs the same procedure name on ACCWork, and mvarID must
    ''' be set first. Because the OleDb GetObject stops at column 29, Email and Balance are not
    ''' refreshed by this overload.
    ''' </summary>
    Public Overloads Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
        Dim myOleDbConnect As New OleDbCommand
        Try

            Dim myOleDbReader As OleDbDataReader
            myOleDbConnect.CommandText = Me.TableName & "_Load"
            myOleDbConnect.Connection = Me.ACCWork
            ' OleDb binds stored procedure parameters by position, not by name, so this single
            ' parameter must be the procedure's first.
            myOleDbConnect.Parameters.AddWithValue("@mvarID", mvarID)
            myOleDbConnect.CommandType = CommandType.StoredProcedure
            myOleDbReader = myOleDbConnect.ExecuteReader
            If Not GetObject(myOleDbReader, True) Then Return False
            myOleDbReader = Nothing
            myOleDbConnect = Nothing
            Load = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    ''' <summary>
    ''' Writes every field through _Insert when mvarID is 0, and through _Update otherwise. It
    ''' stamps the date fields, reads back a new ID, and writes an audit entry when IsSpyAction is
    ''' set. It returns True only when the command and the audit write both succeed.
    ''' </summary>
    Public Overloads Overrides Function Save() As Boolean
        Dim mySqlConnect As New SqlClient.SqlCommand
        Dim blnUpdate As Boolean
        If mvarID = 0 Then
            mySqlConnect.CommandText = Me.TableName & "_Insert"
            mySqlConnect.Parameters.AddWithValue("@mvarID", mvarID)
            ' On insert @mvarID is an output parameter, and its value is read back into mvarID
            ' after ExecuteNonQuery.
            mySqlConnect.Parameters("@mvarID").Direction = ParameterDirection.Output
        Else
            blnUpdate = True
            ' On update the existing ID is sent as an input parameter to pick the row to change.
            mySqlConnect.Parameters.AddWithValue("@mvarID", mvarID)
            mySqlConnect.CommandText = Me.TableName & "_Update"
        End If
        mySqlConnect.Connection = Me.DBWork
        mySqlConnect.CommandType = CommandType.StoredProcedure
        mySqlConnect.Parameters.AddWithValue("@mvarParent", mvarParent)
        mySqlConnect.Parameters.AddWithValue("@mvarParentMe", mvarParentMe)
        mySqlConnect.Parameters.AddWithValue("@mvarAccountName", mvarAccountName)
        mySqlConnect.Parameters.AddWithValue("@mvarAccountNumber", mvarAccountNumber)
        mySqlConnect.Parameters.AddWithValue("@mvarAccountType", mvarAccountType.ID)
        mySqlConnect.Parameters.AddWithValue("@mvarCreditLimit", mvarCreditLimit)
        mySqlConnect.Parameters.AddWithValue("@mvarAccountCurrentcy", mvarAccountCurrentcy.ID)
        mySqlConnect.Parameters.AddWithValue("@mvarContact", mvarContact)
        mySqlConnect.Parameters.AddWithValue("@mvarPhone", mvarPhone)
        mySqlConnect.Parameters.AddWithValue("@mvarFax", mvarFax)
        mySqlConnect.Parameters.AddWithValue("@mvarARAdress1", mvarARAdress1)
        mySqlConnect.Parameters.AddWithValue("@mvarARTax", mvarARTax)
        mySqlConnect.Parameters.AddWithValue("@mvarIncludeBactch", mvarIncludeBactch)
        mySqlConnect.Parameters.AddWithValue("@mvarPermanentAccount", mvarPermanentAccount)
        mySqlConnect.Parameters.AddWithValue("@mvarLastRemiderSent", mvarLastRemiderSent)
        mySqlConnect.Parameters.AddWithValue("@mvarLastReminderText", mvarLastReminderText)
        mySqlConnect.Parameters.AddWithValue("@mvarNguoiDung", mvarNguoiDung.ID)
        mySqlConnect.Parameters.AddWithValue("@mvarCapDo", mvarCapDo)
        ' GetServeDate is called on mvarTGTN just before it is bound, so whatever that call places
        ' in the field is what gets stored, on insert and on update alike.
        Call BSHotelSercurity.BSHSubFunctions.GetServeDate(mvarTGTN, Me.DBWork)
        mySqlConnect.Parameters.AddWithValue("@mvarTGTN", mvarTGTN)
        mySqlConnect.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        mySqlConnect.Parameters.AddWithValue("@mvarFlagType", mvarFlagType)
        ' On insert, @mvarNguoiDung2 takes mvarNguoiDung's ID and TGTN2 is stamped. On update,
        ' mvarNguoiDung2 and mvarTGTN2 go out as they are, keeping whatever Load or the setters
        ' left in them.
        If mvarID = 0 Then
            mySqlConnect.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung.ID)
            Call BSHotelSercurity.BSHSubFunctions.GetServeDate(mvarTGTN2, Me.DBWork)
        Else
            mySqlConnect.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung2.ID)
        End If
        mySqlConnect.Parameters.AddWithValue("@mvarTGTN2", mvarTGTN2)
        mySqlConnect.Parameters.AddWithValue("@mvarCode", mvarCode)
        mySqlConnect.Parameters.AddWithValue("@mvarCode1", mvarCode1)
        mySqlConnect.Parameters.AddWithValue("@mvarStore", mvarStore)
        mySqlConnect.Parameters.AddWithValue("@mvarStore2", mvarStore2)
        mySqlConnect.Parameters.AddWithValue("@mvarStore3", mvarStore3)
        mySqlConnect.Parameters.AddWithValue("@mvarVIPCode", mvarVIPCode)
        mySqlConnect.Parameters.AddWithValue("@mvarEmail", mvarEmail)
        mySqlConnect.Parameters.AddWithValue("@mvarBalance", mvarBalance)

        Try
            mySqlConnect.ExecuteNonQuery()
            ' Reading the output value here, before the audit block, is what lets the audit entry
            ' below record the new row's ID instead of 0.
            If mvarID = 0 Then mvarID = mySqlConnect.Parameters("@mvarID").Value

            ' The log write is inside the same Try, so an exception from it shows a message and
            ' makes Save return False even though ExecuteNonQuery has already written the row.
            If mvarIsSpyAction Then
                Dim TheoDoiHanhDong As New BSHotelSercurity.BSTheoDoiHanhDong
                TheoDoiHanhDong.DBWork = Me.DBWork
                TheoDoiHanhDong.DataIOMethod = Me.DataIOMethod
                ' The audit entry is attributed to the mvarNguoiDung object held by this record.
                TheoDoiHanhDong.Parent = mvarNguoiDung
                TheoDoiHanhDong.ObjectID = mvarID
                ' blnUpdate is set only on the update branch, so 118 is logged for an update and 117
                ' for an insert, both under table 101.
                If blnUpdate Then
                    TheoDoiHanhDong.ActionID = 118
                Else
                    TheoDoiHanhDong.ActionID = 117
                End If
                TheoDoiHanhDong.TableID = 101
                ' The audit entry's date comes from the same GetServeDate call used for TGTN.
                Call BSHotelSercurity.BSHSubFunctions.GetServeDate(TheoDoiHanhDong.NgayThang, Me.DBWork)
                TheoDoiHanhDong.Save()
            End If

            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Save = False
        End Try
        mySqlConnect = Nothing
    End Function

    ''' <summary>
    ''' The OleDb counterpart of Save. Its parameters are bound by position, so the order below must
    ''' match the procedure's signature. It writes no audit entry, and it gets a new row's ID with a
    ''' separate query.
    ''' </summary>
    Public Overloads Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Dim myOleDbConnect As New OleDbCommand
        ' There is no @mvarID on insert, so the positional list starts at @mvarParent. On update
        ' @mvarID comes first, so the _Update procedure on this path takes one more leading
        ' parameter than _Insert.
        If mvarID = 0 Then
            myOleDbConnect.CommandText = Me.TableName & "_Insert"
        Else
            myOleDbConnect.Parameters.AddWithValue("@mvarID", mvarID)
            myOleDbConnect.CommandText = Me.TableName & "_Update"
        End If
        myOleDbConnect.Connection = Me.ACCWork
        myOleDbConnect.CommandType = CommandType.StoredProcedure
        myOleDbConnect.Parameters.AddWithValue("@mvarParent", mvarParent)
        myOleDbConnect.Parameters.AddWithValue("@mvarParentMe", mvarParentMe)
        myOleDbConnect.Parameters.AddWithValue("@mvarAccountName", mvarAccountName)
        myOleDbConnect.Parameters.AddWithValue("@mvarAccountNumber", mvarAccountNumber)
        myOleDbConnect.Parameters.AddWithValue("@mvarAccountType", mvarAccountType.ID)
        myOleDbConnect.Parameters.AddWithValue("@mvarCreditLimit", mvarCreditLimit)
        myOleDbConnect.Parameters.AddWithValue("@mvarAccountCurrentcy", mvarAccountCurrentcy.ID)
        myOleDbConnect.Parameters.AddWithValue("@mvarContact", mvarContact)
        myOleDbConnect.Parameters.AddWithValue("@mvarPhone", mvarPhone)
        myOleDbConnect.Parameters.AddWithValue("@mvarFax", mvarFax)
        myOleDbConnect.Parameters.AddWithValue("@mvarARAdress1", mvarARAdress1)
        myOleDbConnect.Parameters.AddWithValue("@mvarARTax", mvarARTax)
        myOleDbConnect.Parameters.AddWithValue("@mvarIncludeBactch", mvarIncludeBactch)
        myOleDbConnect.Parameters.AddWithValue("@mvarPermanentAccount", mvarPermanentAccount)
        myOleDbConnect.Parameters.AddWithValue("@mvarLastRemiderSent", mvarLastRemiderSent)
        myOleDbConnect.Parameters.AddWithValue("@mvarLastReminderText", mvarLastReminderText)
        myOleDbConnect.Parameters.AddWithValue("@mvarNguoiDung", mvarNguoiDung.ID)
        myOleDbConnect.Parameters.AddWithValue("@mvarCapDo", mvarCapDo)
        ' The date is still fetched through DBWork, the SqlClient connection, even though the
        ' write below goes over ACCWork.
        Call BSHotelSercurity.BSHSubFunctions.GetServeDate(mvarTGTN, Me.DBWork)
        myOleDbConnect.Parameters.AddWithValue("@mvarTGTN", mvarTGTN)
        myOleDbConnect.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        myOleDbConnect.Parameters.AddWithValue("@mvarFlagType", mvarFlagType)
        ' As on the SQL Server path, the creator is taken from NguoiDung on insert and TGTN2 is
        ' stamped for a new row.
        If mvarID = 0 Then
            myOleDbConnect.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung.ID)
            Call BSHotelSercurity.BSHSubFunctions.GetServeDate(mvarTGTN2, Me.DBWork)
        Else
            myOleDbConnect.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung2.ID)
        End If
        myOleDbConnect.Parameters.AddWithValue("@mvarTGTN2", mvarTGTN2)
        myOleDbConnect.Parameters.AddWithValue("@mvarCode", mvarCode)
        myOleDbConnect.Parameters.AddWithValue("@mvarCode1", mvarCode1)
        myOleDbConnect.Parameters.AddWithValue("@mvarStore", mvarStore)
        myOleDbConnect.Parameters.AddWithValue("@mvarStore2", mvarStore2)
        myOleDbConnect.Parameters.AddWithValue("@mvarStore3", mvarStore3)
        myOleDbConnect.Parameters.AddWithValue("@mvarVIPCode", mvarVIPCode)
        myOleDbConnect.Parameters.AddWithValue("@mvarEmail", mvarEmail)
        myOleDbConnect.Parameters.AddWithValue("@mvarBalance", mvarBalance)
        Try
            myOleDbConnect.ExecuteNonQuery()
            ' Only for an insert: the new ID is read on the same ACCWork connection right after
            ' ExecuteNonQuery, so @@IDENTITY refers to the identity generated there.
            If mvarID = 0 Then
                Dim myGetIDCommand As New OleDbCommand
                myGetIDCommand.Connection = Me.ACCWork
                myGetIDCommand.CommandText = "SELECT @@IDENTITY "
                Try
                    ' If this query fails, a message is shown but the outer block still sets Save
                    ' to True, and mvarID stays 0.
                    mvarID = myGetIDCommand.ExecuteScalar()
                    myGetIDCommand = Nothing
                Catch ex As Exception
                    myGetIDCommand = Nothing
                    MessageBox.Show(ex.Message.ToString & "Can't get object's ID after inserted to database", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End Try
            End If
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Save = False
        End Try
        myOleDbConnect = Nothing
    End Function
    ''' <summary>
    ''' Takes the next sequence number and sets TableName to TABLE_AR_AccountName, which every
    ''' procedure name in this class is built from.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mvarCount += 1
        mvarCountMe = mvarCount
        Me.TableName = TABLE_AR_AccountName
    End Sub

    ''' <summary>
    ''' Same as the default constructor, except that the Table argument replaces
    ''' TABLE_AR_AccountName. For example, Table "X" makes Load call "X_Load" and Save call
    ''' "X_Insert" or "X_Update".
    ''' </summary>
    Public Sub New(ByVal Table As String)
        MyBase.New()
        mvarCount += 1
        mvarCountMe = mvarCount
        Me.TableName = TABLE_AR_AccountName
        Me.TableName = Table
    End Sub

    ''' <summary>
    ''' Returns a copy with ID 0 and a new sequence number. When IsSave is True it inserts the copy
    ''' at once, through SqlClient by default or through OleDb when IsAccess is True. An exception
    ''' shows a message.
    ''' </summary>
    Public Function Copy(Optional ByVal IsAccess As Boolean = False, Optional ByVal IsSave As Boolean = False) As BARAcountName
        Try
            ' MemberwiseClone copies references, so the copy shares mvarAccountType,
            ' mvarAccountCurrentcy, mvarNguoiDung and mvarNguoiDung2 with the original. Changing
            ' the ID of one of these on either object changes it on both.
            Copy = MemberwiseClone()
            mvarCount += 1
            Copy.mvarCountMe = mvarCount
            ' Setting ID to 0 is what makes the following Save run _Insert instead of overwriting
            ' the source row.
            Copy.ID = 0
            If IsSave Then
                If Not IsAccess Then
                    Copy.Save()
                Else
                    Copy.Save(True)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row with mvarID through SqlClient and logs the deletion when IsSpyAction is set.
    ''' An ID of 0 returns True without touching the database. An exception shows a message and
    ''' leaves the default False.
    ''' </summary>
    Public Overloads Overrides Function Delete() As Boolean
        Dim mySqlConnect As New SqlClient.SqlCommand
        If mvarID = 0 Then Return True
        mySqlConnect.CommandText = Me.TableName & "_Delete"
        mySqlConnect.Connection = Me.DBWork
        mySqlConnect.CommandType = CommandType.StoredProcedure
        mySqlConnect.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            mySqlConnect.ExecuteNonQuery()

            ' As in Save, a failure in the audit write is caught here, so the method returns False
            ' even though the delete has already run.
            If mvarIsSpyAction Then
                Dim TheoDoiHanhDong As New BSHotelSercurity.BSTheoDoiHanhDong
                TheoDoiHanhDong.DBWork = Me.DBWork
                TheoDoiHanhDong.DataIOMethod = Me.DataIOMethod
                TheoDoiHanhDong.Parent = mvarNguoiDung
                TheoDoiHanhDong.ObjectID = mvarID
                TheoDoiHanhDong.ActionID = 119
                TheoDoiHanhDong.TableID = 101
                Call BSHotelSercurity.BSHSubFunctions.GetServeDate(TheoDoiHanhDong.NgayThang, Me.DBWork)
                TheoDoiHanhDong.Save()
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
        mySqlConnect = Nothing
    End Function

    ''' <summary>
    ''' The OleDb delete: it returns True without a call when mvarID is 0, writes no audit entry,
    ''' and returns False after showing the message when the command fails.
    ''' </summary>
    Public Overloads Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Dim myOleDbConnect As New OleDbCommand
        If mvarID = 0 Then Return True
        myOleDbConnect.CommandText = Me.TableName & "_Delete"
        myOleDbConnect.Connection = Me.ACCWork
        myOleDbConnect.CommandType = CommandType.StoredProcedure
        myOleDbConnect.Parameters.AddWithValue("@mvarID", mvarID)
        Try
            myOleDbConnect.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Delete = False
        End Try
        myOleDbConnect = Nothing
    End Function

    ''' <summary>
    ''' A Parent of 0 skips the call. Otherwise the delete is keyed on mvarParent: every row sharing
    ''' that Parent is removed, not only this one.
    ''' </summary>
    Public Function DeleteByParent() As Boolean
        Dim mySqlConnect As New SqlClient.SqlCommand
        If mvarParent = 0 Then Return True
        ' Unlike Delete, this one neither checks IsSpyAction nor writes an audit entry. An
        ' exception shows a message and leaves the default False.
        mySqlConnect.CommandText = Me.TableName & "_Delete_ByParent"
        mySqlConnect.Connection = Me.DBWork
        mySqlConnect.CommandType = CommandType.StoredProcedure
        mySqlConnect.Parameters.AddWithValue("@mvarParent", mvarParent)
        Try
            mySqlConnect.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
        mySqlConnect = Nothing
    End Function

    ''' <summary>
    ''' Same rule as the SQL Server version: a Parent of 0 skips the call, and otherwise all rows with
    ''' this Parent are deleted.
    ''' </summary>
    Public Function DeleteByParent(ByRef IsAccess As Boolean) As Boolean
        Dim myOleDbConnect As New OleDbCommand
        If mvarParent = 0 Then Return True
        ' The single positional parameter must be the procedure's first, as on every OleDb call
        ' here.
        myOleDbConnect.CommandText = Me.TableName & "_Delete_ByParent"
        myOleDbConnect.Connection = Me.ACCWork
        myOleDbConnect.CommandType = CommandType.StoredProcedure
        myOleDbConnect.Parameters.AddWithValue("@mvarParent", mvarParent)
        Try
            myOleDbConnect.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            DeleteByParent = False
        End Try
        myOleDbConnect = Nothing
    End Function

    ''' <summary>
    ''' Builds a BARAccountSumary from the current fields and shares this object's DBWork. It reads
    ''' nothing from the database, and it returns Nothing if any assignment throws.
    ''' </summary>
    Public Function Cast() As BARAccountSumary
        Try
            Dim AccountSumary As New BARAccountSumary
            AccountSumary.DBWork = Me.DBWork
            AccountSumary.AccountName = mvarAccountName
            AccountSumary.AccountNumber = mvarAccountNumber
            AccountSumary.Address = mvarARAdress1
            AccountSumary.Balance = mvarBalance
            AccountSumary.ContactPerson = mvarContact
            AccountSumary.CreditLimit = mvarCreditLimit
            ' Currency and Type copy Ten from the linked index objects, so they show names only
            ' after GetObject has loaded those objects for the current IDs.
            AccountSumary.Currency = mvarAccountCurrentcy.Ten
            AccountSumary.ID = Me.ID
            AccountSumary.Parent = Me.Parent
            AccountSumary.Status = mvarStatus
            AccountSumary.Type = mvarAccountType.Ten
            AccountSumary.VIPCode = mvarVIPCode
            Cast = AccountSumary
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    ''' <summary>
    ''' Returns the procedure's scalar as an Integer. Nothing converts to 0. When the procedure fails
    ''' the function returns -1, as CheckStatus does.
    ''' </summary>
    Public Shared Function CheckExistsByParentMe(ByRef DBW As Data.SqlClient.SqlConnection, ByVal nParentMe As Integer) As Integer
        Dim myDBWCommand As New Data.SqlClient.SqlCommand
        Try
            ' The procedure name is fixed rather than built from TableName, because this shared
            ' function has no instance; a table passed to New(Table) does not affect it.
            myDBWCommand.CommandText = "DATA_ARAcountName_Check_ByParentMe"
            myDBWCommand.Connection = DBW
            myDBWCommand.Parameters.AddWithValue("@mvarParentMe", nParentMe)
            myDBWCommand.CommandType = CommandType.StoredProcedure
            ' The scalar is converted to Integer: a procedure that returns no row gives Nothing,
            ' which becomes 0, while a DBNull cannot be converted and falls into the Catch.
            CheckExistsByParentMe = myDBWCommand.ExecuteScalar
            myDBWCommand = Nothing
            Return CheckExistsByParentMe
        Catch ex As Exception
            Return ZENLETEC_ERR_CODE 'Condition error
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored status for the given ParentMe. A null scalar and an empty result both end
    ''' as Normal, and a failure returns ZENLETEC_ERR_CODE, a value outside the enum that callers
    ''' must test for separately.
    ''' </summary>
    Public Shared Function CheckStatus(ByRef DBW As Data.SqlClient.SqlConnection, ByVal nParentMe As Integer) As TypeStatus
        Dim myDBWCommand As New Data.SqlClient.SqlCommand
        Try
            myDBWCommand.CommandText = "DATA_ARAcountName_CheckStaus_ByParentMe"
            myDBWCommand.Connection = DBW
            myDBWCommand.Parameters.AddWithValue("@mvarParentMe", nParentMe)
            myDBWCommand.CommandType = CommandType.StoredProcedure
            Try
                Dim myVal As Object
                myVal = myDBWCommand.ExecuteScalar
                ' IsDBNull is False for Nothing, so when no row comes back, Nothing is assigned
                ' and converts to 0, which is Normal, the same result as a null column.
                If Not IsDBNull(myVal) Then
                    CheckStatus = myVal
                Else
                    CheckStatus = TypeStatus.Normal 'Condition normal
                End If
            Catch ex As Exception
                ' The inner Catch handles execution and conversion errors. The outer Catch covers
                ' failures while the command is being set up.
                CheckStatus = ZENLETEC_ERR_CODE 'Condition error
            End Try

            myDBWCommand = Nothing
            Return CheckStatus
        Catch ex As Exception
            Return ZENLETEC_ERR_CODE 'Condition error
        End Try
    End Function

    '==============================
    ' Tra ve so du'
    '==============================
    Public Shared Function GetBalance(ByRef DBW As Data.SqlClient.SqlConnection, ByVal nIDComAgent As Integer) As Double
        ' Returns the balance for the given ID, which is bound to @mvarParentMe. A missing row
        ' converts to 0, and any exception, including a DBNull result that cannot convert, also
        ' ends with the default 0, so those cases cannot be told apart from a balance of zero.
        Dim myDBWCommand As New Data.SqlClient.SqlCommand
        Try
            myDBWCommand.CommandText = "DATA_ARAcountName_GetBalance_ByParentMe"
            myDBWCommand.Connection = DBW
            myDBWCommand.Parameters.AddWithValue("@mvarParentMe", nIDComAgent)
            myDBWCommand.CommandType = CommandType.StoredProcedure
            ' The scalar is converted to Double here; for example, a decimal result of 1500.5
            ' comes back as 1500.5.
            GetBalance = myDBWCommand.ExecuteScalar
            myDBWCommand = Nothing
            Return GetBalance
        Catch ex As Exception
        End Try
    End Function

#End Region
End Class
