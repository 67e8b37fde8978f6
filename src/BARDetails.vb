' Models one debit or credit entry that links to an account-name object and two user objects. It
' moves the entry between those fields and a database through stored procedures named from
' TableName plus _Load, _Insert, _Update, _Delete or _Delete_ByParent. Every database operation
' comes in a SqlClient form that uses DBWork and an OleDb form, picked by the IsAccess overload,
' that uses ACCWork; ID, or Parent for DeleteByParent, must be set and the matching connection
' open before the call. Loading reads one 31-column row into the fields, closes the reader, then
' hands the connection to the linked objects and loads each by the ID it just received. Saving
' inserts when ID is 0 and updates otherwise, and the SQL Save and Delete also write a tracking
' record while IsSpyAction is True. A shared counter numbers every instance made by a constructor
' or by Copy, and ShowToListView writes the loaded values into a ListView row chosen by column
' count.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports BNH_SECURYTY05
Imports BSHotelSercurity

''' <summary>
''' Load, Save and Delete override the base class's versions, each in a SQL form and an Access form
''' that carry the same fields, so a new column has to be added to both GetObject overloads, both
''' Save methods and, if shown, both ShowToListView overloads.
''' </summary>
Public Class BARDetails
    Inherits BLData60.BNHBaseDataClass

    '#####################ENUM##################
    Public Enum TypeCodeDetails
        'F: From FO
        'P: Payment
        'C: Compress
        'T: Transfer
        'A: Adjustment
        TransferFromFO = 0
        Payment = 1
        Compress = 2
        Transfer = 3
        Adjustment = 4
    End Enum
    Public Enum TypeStatus
        ''' <summary>
        ''' Active is 0, so a new object and a NULL status column both come out Active.
        ''' </summary>
        Active = 0
        Deactive = 1
    End Enum
    ''' <summary>
    ''' ShowTypeCode shows each type by these letters.
    ''' </summary>
    Public Const ADJ_FROM_FO As String = "F"
    Public Const ADJ_PAYMENT As String = "P"
    Public Const ADJ_COMPRESS As String = "C"
    Public Const ADJ_TRANSFER As String = "T"
    Public Const ADJ_ADJUSTMENT As String = "A"
    '--Tracking and report
    Private mvarIsSpyAction As Boolean = True
    ''' <summary>
    ''' Defaults to True; while True the SQL Save and Delete each add a tracking record after their
    ''' database call, and the Access overloads never log whatever this value is.
    ''' </summary>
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
    '###########################################
    Public ReadOnly Property Count() As Integer
        Get
            ' The number this instance took from the shared counter when it was built or copied;
            ' it has nothing to do with ID and is never stored.
            Count = mvarCountMe
        End Get
    End Property
    ''' <summary>
    ''' Shared by every BARDetails in the process and only ever increased, by both constructors and
    ''' by Copy, so it counts all instances made so far and is not lowered when one is discarded.
    ''' </summary>
    Private Shared mvarCount As Integer
    Private mvarCountMe As Integer
    '+++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++++    BASIC PROPERTIES DECLARATION       +++++++
    '+++++++++++++++++++++++++++++++++++++++++++++++++++
    Private mvarReportFileName As String
    ''' <summary>
    ''' 0 marks an entry not yet stored: Save then inserts, Delete and Delete(True) return True
    ''' without touching the database, and Load sends 0 as the key.
    ''' </summary>
    Private mvarID As Integer
    ''' <summary>
    ''' Sent on save and used as the only key of DeleteByParent, where 0 makes that method return
    ''' True without a call.
    ''' </summary>
    Private mvarParent As Integer
    Private mvarParentMe As Integer
    ''' <summary>
    ''' Created up front so GetObject can set its ID straight away; only that ID is stored with the
    ''' row, and its AccountName and AccountNumber are what the list view shows first.
    ''' </summary>
    Private mvarAccountName As New BARAcountName
    Private mvarFolioID As Integer
    Private mvarInHouse As Integer
    Private mvarDebitor As Integer
    Private mvarDebitorOrigin As Integer
    Private mvarGuestName As String = ""
    ''' <summary>
    ''' Starts at, and falls back to, ZENLETEC_MIN_DATE when the column is NULL; ShowToListView
    ''' splits it into a date column and an hour:minute column.
    ''' </summary>
    Private mvarNgayThang As Date = ZENLETEC_MIN_DATE
    Private mvarDescription As String = ""
    ''' <summary>
    ''' Together with mvarCredit this gives ShowAmountActivity; only Debit appears in the list view.
    ''' </summary>
    Private mvarDebit As Double
    Private mvarCredit As Double
    Private mvarCompress As Integer
    Private mvarTypeCode As TypeCodeDetails
    Private mvarNguoiDung As New BSNguoiDung
    Private mvarCapDo As Integer
    ''' <summary>
    ''' On every Save, SQL or Access, this field is passed to GetServeDate before being added as a
    ''' parameter, so what is stored is whatever that call leaves in it, not what the caller set.
    ''' </summary>
    Private mvarTGTN As Date = ZENLETEC_MIN_DATE
    Private mvarNguoiDung2 As New BSNguoiDung
    ''' <summary>
    ''' Passed through GetServeDate only when inserting; an update sends it as it stands, normally
    ''' the value Load read back.
    ''' </summary>
    Private mvarTGTN2 As Date = ZENLETEC_MIN_DATE
    Private mvarGhiChu As String = ""
    Private mvarInvoice As String = ""
    Private mvarStatus As TypeStatus
    Private mvarFlagType As Integer
    Private mvarCode1 As String = ""
    Private mvarCode2 As String = ""
    Private mvarStore1 As Double
    Private mvarStore2 As Integer
    Private mvarAdjustment As String = ""
    Private mvarStatusAccount As Integer
    Private mvarInvoiceID As Integer

    '+++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++++    SAMPLE "PROPERTIES"                +++++++
    '+++++++++++++++++++++++++++++++++++++++++++++++++++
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
    Public Property AccountName() As BARAcountName
        Get
            AccountName = mvarAccountName
        End Get
        Set(ByVal Value As BARAcountName)
            mvarAccountName = Value
        End Set
    End Property
    Public Property FolioID() As Integer
        Get
            FolioID = mvarFolioID
        End Get
        Set(ByVal Value As Integer)
            mvarFolioID = Value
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
    Public Property Debitor() As Integer
        Get
            Debitor = mvarDebitor
        End Get
        Set(ByVal Value As Integer)
            mvarDebitor = Value
        End Set
    End Property
    Public Property DebitorOrigin() As Integer
        Get
            DebitorOrigin = mvarDebitorOrigin
        End Get
        Set(ByVal Value As Integer)
            mvarDebitorOrigin = Value
        End Set
    End Property
    Public Property GuestName() As String
        Get
            GuestName = mvarGuestName
        End Get
        Set(ByVal Value As String)
            mvarGuestName = Value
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
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Public Property Debit() As Double
        Get
            Debit = mvarDebit
        End Get
        Set(ByVal Value As Double)
            mvarDebit = Value
        End Set
    End Property
    Public Property Credit() As Double
        Get
            Credit = mvarCredit
        End Get
        Set(ByVal Value As Double)
            mvarCredit = Value
        End Set
    End Property
    Public Property Compress() As Integer
        Get
            Compress = mvarCompress
        End Get
        Set(ByVal Value As Integer)
            mvarCompress = Value
        End Set
    End Property
    Public Property TypeCode() As TypeCodeDetails
        Get
            TypeCode = mvarTypeCode
        End Get
        Set(ByVal Value As TypeCodeDetails)
            mvarTypeCode = Value
        End Set
    End Property
    Public Property NguoiDung() As BSNguoiDung
        Get
            NguoiDung = mvarNguoiDung
        End Get
        Set(ByVal Value As BSNguoiDung)
            mvarNguoiDung = Value
        End Set
    End Property
    Public ReadOnly Property ShowAmountActivity() As Double
        Get
            ' The line's signed amount. For example, Debit 100 and Credit 40 gives 60, Debit
            ' 100 and Credit 0 gives 100, and Credit 40 alone gives -40.
            ShowAmountActivity = mvarDebit - mvarCredit
        End Get
    End Property
    Public ReadOnly Property ShowTypeCode() As String
        Get
            ' A type code outside the enum, such as one read from the database, returns Nothing.
            Select Case mvarTypeCode
                Case TypeCodeDetails.Adjustment
                    Return ADJ_ADJUSTMENT
                Case TypeCodeDetails.Compress
                    Return ADJ_COMPRESS
                Case TypeCodeDetails.Payment
                    Return ADJ_PAYMENT
                Case TypeCodeDetails.Transfer
                    Return ADJ_TRANSFER
                Case TypeCodeDetails.TransferFromFO
                    Return ADJ_FROM_FO
                Case Else
            End Select
        End Get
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
    Public Property NguoiDung2() As BSNguoiDung
        Get
            NguoiDung2 = mvarNguoiDung2
        End Get
        Set(ByVal Value As BSNguoiDung)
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
    Public Property GhiChu() As String
        Get
            GhiChu = mvarGhiChu
        End Get
        Set(ByVal Value As String)
            mvarGhiChu = Value
        End Set
    End Property
    Public Property Invoice() As String
        Get
            Invoice = mvarInvoice
        End Get
        Set(ByVal Value As String)
            mvarInvoice = Value
        End Set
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
    Public Property Code1() As String
        Get
            Code1 = mvarCode1
        End Get
        Set(ByVal Value As String)
            mvarCode1 = Value
        End Set
    End Property
    Public Property Code2() As String
        Get
            Code2 = mvarCode2
        End Get
        Set(ByVal Value As String)
            mvarCode2 = Value
        End Set
    End Property
    Public Property Store1() As Double
        Get
            Store1 = mvarStore1
        End Get
        Set(ByVal Value As Double)
            mvarStore1 = Value
        End Set
    End Property
    Public Property Store2() As Integer
        Get
            Store2 = mvarStore2
        End Get
        Set(ByVal Value As Integer)
            mvarStore2 = Value
        End Set
    End Property
    Public Property Adjustment() As String
        Get
            Adjustment = mvarAdjustment
        End Get
        Set(ByVal value As String)
            mvarAdjustment = value
        End Set
    End Property
    Public Property StatusAccount() As Integer
        Get
            StatusAccount = mvarStatusAccount
        End Get
        Set(ByVal Value As Integer)
            mvarStatusAccount = Value
        End Set
    End Property
    Public Property InvoiceID() As Integer
        Get
            InvoiceID = mvarInvoiceID
        End Get
        Set(ByVal Value As Integer)
            mvarInvoiceID = Value
        End Set
    End Property
    '===================================================================
    ' GetObject for Access, that is get values of returned values DataReader
    ' and saving to object's properties.
    ' myReader is the OleDb DataReader returned.
    ' IsAccess to devide it from SQL's GetObject function.
    '===================================================================
    '	Return True : if calling to GetObject success
    '	Return False : if calling to GetOobject error
    '	Side effect : none
    '===================================================================
    Private Function GetObject(ByRef myReader As System.Data.OleDb.OleDbDataReader, ByRef IsAccess As Boolean) As Boolean
        ' The IsAccess argument is never read; it only separates this overload from the
        ' SqlDataReader one. Any exception, from a column conversion or from a linked Load, closes
        ' the reader, shows the message and returns False, the default of a Boolean function that
        ' ends without Return.
        Try

            ' Columns 0 to 30 must come in exactly this order from the _Load procedure, and
            ' the SQL overload below reads the same layout. A NULL column becomes 0, 1/1/1900 or an
            ' empty string. IIf evaluates both arguments, so GetValue also runs for NULL
            ' columns. If no row comes back, every field keeps its previous value, the linked
            ' objects still reload with their current IDs, and True is returned.
            If myReader.Read Then
                ' IIf returns Object, so each assignment converts at run time under Option Strict
                ' Off; a value that cannot become the field's type throws into the Catch, leaving
                ' the fields before it already changed.
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarParentMe = IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2))
                ' Only the key is set here; the account object is filled after the reader closes,
                ' by its own Load.
                mvarAccountName.ID = IIf(myReader.IsDBNull(3), 0, myReader.GetValue(3))
                mvarFolioID = IIf(myReader.IsDBNull(4), 0, myReader.GetValue(4))
                mvarInHouse = IIf(myReader.IsDBNull(5), 0, myReader.GetValue(5))
                mvarDebitor = IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6))
                mvarDebitorOrigin = IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7))
                mvarGuestName = IIf(myReader.IsDBNull(8), "", myReader.GetValue(8))
                mvarNgayThang = IIf(myReader.IsDBNull(9), ZENLETEC_MIN_DATE, myReader.GetValue(9))
                mvarDescription = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarDebit = IIf(myReader.IsDBNull(11), 0, myReader.GetValue(11))
                mvarCredit = IIf(myReader.IsDBNull(12), 0, myReader.GetValue(12))
                mvarCompress = IIf(myReader.IsDBNull(13), 0, myReader.GetValue(13))
                mvarTypeCode = IIf(myReader.IsDBNull(14), 0, myReader.GetValue(14))
                mvarNguoiDung.ID = IIf(myReader.IsDBNull(15), 0, myReader.GetValue(15))
                mvarCapDo = IIf(myReader.IsDBNull(16), 0, myReader.GetValue(16))
                mvarTGTN = IIf(myReader.IsDBNull(17), ZENLETEC_MIN_DATE, myReader.GetValue(17))
                mvarNguoiDung2.ID = IIf(myReader.IsDBNull(18), 0, myReader.GetValue(18))
                mvarTGTN2 = IIf(myReader.IsDBNull(19), ZENLETEC_MIN_DATE, myReader.GetValue(19))
                mvarGhiChu = IIf(myReader.IsDBNull(20), "", myReader.GetValue(20))
                mvarInvoice = IIf(myReader.IsDBNull(21), "", myReader.GetValue(21))
                mvarStatus = IIf(myReader.IsDBNull(22), 0, myReader.GetValue(22))
                mvarFlagType = IIf(myReader.IsDBNull(23), 0, myReader.GetValue(23))
                mvarCode1 = IIf(myReader.IsDBNull(24), "", myReader.GetValue(24))
                mvarCode2 = IIf(myReader.IsDBNull(25), "", myReader.GetValue(25))
                mvarStore1 = IIf(myReader.IsDBNull(26), 0, myReader.GetValue(26))
                mvarStore2 = IIf(myReader.IsDBNull(27), 0, myReader.GetValue(27))
                mvarAdjustment = IIf(myReader.IsDBNull(28), "", myReader.GetValue(28))
                mvarStatusAccount = IIf(myReader.IsDBNull(29), 0, myReader.GetValue(29))
                mvarInvoiceID = IIf(myReader.IsDBNull(30), 0, myReader.GetValue(30))
            End If
            ' The reader is closed before the linked objects run their own commands on the same
            ' connection, so none of them starts while this reader is still open on it.
            myReader.Close()
            ' The linked objects take this object's Access connection and the Access Load
            ' overload, so they read from the same database as this row; a linked ID of 0 is still
            ' sent to Load.
            mvarAccountName.ACCWork = Me.ACCWork
            mvarAccountName.DataIOMethod = Me.DataIOMethod
            mvarAccountName.Load(True)
            mvarNguoiDung.ACCWork = Me.ACCWork
            mvarNguoiDung.DataIOMethod = Me.DataIOMethod
            mvarNguoiDung.Load(True)
            mvarNguoiDung2.ACCWork = Me.ACCWork
            mvarNguoiDung2.DataIOMethod = Me.DataIOMethod
            mvarNguoiDung2.Load(True)
            Return True
        Catch ex As Exception
            ' Closing here also covers failures raised after the first Close, such as in a linked
            ' Load; Close on an already closed reader does nothing.
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    '######################################################
    '###	Private function GetObject()
    '###	Purpose:	Get object from returned recordset
    '###	Input :	myReader - DataReader.
    '###	Output :	True/False
    '######################################################
    '	Return True : if calling to SP succeced
    '	Return False : if calling to SP error
    '	Side effect : none
    '===========================================================
    Private Function GetObject(ByRef myReader As SqlDataReader) As Boolean
        ' A change to the column list has to be made here, in the OleDb overload and in both Save
        ' methods, which send the same fields by the same names.
        Try
            If myReader.Read Then
                mvarID = IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0))
                mvarParent = IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1))
                mvarParentMe = IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2))
                mvarAccountName.ID = IIf(myReader.IsDBNull(3), 0, myReader.GetValue(3))
                mvarFolioID = IIf(myReader.IsDBNull(4), 0, myReader.GetValue(4))
                mvarInHouse = IIf(myReader.IsDBNull(5), 0, myReader.GetValue(5))
                mvarDebitor = IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6))
                mvarDebitorOrigin = IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7))
                mvarGuestName = IIf(myReader.IsDBNull(8), "", myReader.GetValue(8))
                mvarNgayThang = IIf(myReader.IsDBNull(9), ZENLETEC_MIN_DATE, myReader.GetValue(9))
                mvarDescription = IIf(myReader.IsDBNull(10), "", myReader.GetValue(10))
                mvarDebit = IIf(myReader.IsDBNull(11), 0, myReader.GetValue(11))
                mvarCredit = IIf(myReader.IsDBNull(12), 0, myReader.GetValue(12))
                mvarCompress = IIf(myReader.IsDBNull(13), 0, myReader.GetValue(13))
                mvarTypeCode = IIf(myReader.IsDBNull(14), 0, myReader.GetValue(14))
                mvarNguoiDung.ID = IIf(myReader.IsDBNull(15), 0, myReader.GetValue(15))
                mvarCapDo = IIf(myReader.IsDBNull(16), 0, myReader.GetValue(16))
                mvarTGTN = IIf(myReader.IsDBNull(17), ZENLETEC_MIN_DATE, myReader.GetValue(17))
                mvarNguoiDung2.ID = IIf(myReader.IsDBNull(18), 0, myReader.GetValue(18))
                mvarTGTN2 = IIf(myReader.IsDBNull(19), ZENLETEC_MIN_DATE, myReader.GetValue(19))
                mvarGhiChu = IIf(myReader.IsDBNull(20), "", myReader.GetValue(20))
                mvarInvoice = IIf(myReader.IsDBNull(21), "", myReader.GetValue(21))
                mvarStatus = IIf(myReader.IsDBNull(22), 0, myReader.GetValue(22))
                mvarFlagType = IIf(myReader.IsDBNull(23), 0, myReader.GetValue(23))
                mvarCode1 = IIf(myReader.IsDBNull(24), "", myReader.GetValue(24))
                mvarCode2 = IIf(myReader.IsDBNull(25), "", myReader.GetValue(25))
                mvarStore1 = IIf(myReader.IsDBNull(26), 0, myReader.GetValue(26))
                mvarStore2 = IIf(myReader.IsDBNull(27), 0, myReader.GetValue(27))
                mvarAdjustment = IIf(myReader.IsDBNull(28), "", myReader.GetValue(28))
                mvarStatusAccount = IIf(myReader.IsDBNull(29), 0, myReader.GetValue(29))
                mvarInvoiceID = IIf(myReader.IsDBNull(30), 0, myReader.GetValue(30))
            End If
            myReader.Close()
            ' Same sequence as the Access side: after the reader is closed, the linked objects
            ' take DBWork and the parameterless Load.
            mvarAccountName.DBWork = Me.DBWork
            mvarAccountName.DataIOMethod = Me.DataIOMethod
            mvarAccountName.Load()
            mvarNguoiDung.DBWork = Me.DBWork
            mvarNguoiDung.DataIOMethod = Me.DataIOMethod
            mvarNguoiDung.Load()
            mvarNguoiDung2.DBWork = Me.DBWork
            mvarNguoiDung2.DataIOMethod = Me.DataIOMethod
            mvarNguoiDung2.Load()
            Return True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    '	Purpose : Get object from database SQL
    '	Input : None
    '	Return : True/False
    '	Side effect : none
    '	Comment : None
    '==========================================================================
    Public Overrides Function Load() As Boolean
        ' Sends mvarID, so ID must be set before calling and DBWork must be open for ExecuteReader
        ' to run; any exception shows a message and returns False by default.
        Dim myCommand As New SqlCommand
        Try
            Dim myReader As SqlDataReader
            ' The procedure name is built from TableName, for example "DATA_ARDetails_Load"
            ' for the default table. False is returned when GetObject cannot read the row.
            myCommand.CommandText = TableName & "_Load"
            myCommand.Connection = Me.DBWork
            ' SqlClient matches parameters by name, so the procedure must declare @mvarID.
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            myCommand.CommandType = CommandType.StoredProcedure
            myReader = myCommand.ExecuteReader
            ' GetObject closes the reader itself on every path, so nothing here needs to.
            If Not GetObject(myReader) Then Return False
            myReader = Nothing
            myCommand = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    '	Purpose : Get object from database MS.Access
    '	Input : IsAccess
    '	Return : True/False
    '	Side effect : none
    '	Comment : None
    '==========================================================================
    Public Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
        ' The IsAccess argument is ignored; only which overload is called matters. The same _Load
        ' name runs as an OleDb stored procedure over ACCWork, and the Access GetObject makes the
        ' linked objects load from ACCWork too.
        Dim myCommand As New System.Data.OleDb.OleDbCommand
        Try
            Dim myReader As System.Data.OleDb.OleDbDataReader
            myCommand.CommandText = TableName & "_Load"
            myCommand.Connection = Me.ACCWork
            ' OleDb binds parameters by position, not name, so the key must be the procedure's
            ' first parameter.
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            myCommand.CommandType = CommandType.StoredProcedure
            myReader = myCommand.ExecuteReader
            If Not GetObject(myReader, True) Then Return False
            myReader = Nothing
            myCommand = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Function
    '	Purpose : Save object to SQL table.
    '	Input : None
    '	Return : True/False
    '	Side effect : none
    '	Comment : None
    '==========================================================================
    Public Overrides Function Save() As Boolean
        ' Every parameter is built before the Try, so an exception there, including one from
        ' GetServeDate, reaches the caller; only the procedure call, the commit and the logging
        ' are inside it, returning True on success and False with a message on failure.
        Dim myCommand As New SqlCommand
        Dim myTrans As SqlTransaction
        If mvarID = 0 Then
            myCommand.CommandText = TableName & "_Insert"
            ' On insert the key goes as an output parameter; its starting value of 0 is replaced
            ' by the ID the procedure writes back, read after the call.
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            myCommand.Parameters("@mvarID").Direction = ParameterDirection.Output
        Else
            ' Save is set here only as a marker for an update; the logging block reads it to
            ' choose Update over Insert, and on the insert path it is still False at that point.
            Save = True
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            myCommand.CommandText = TableName & "_Update"
        End If
        myCommand.Connection = Me.DBWork
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Parameters.AddWithValue("@mvarParent", mvarParent)
        myCommand.Parameters.AddWithValue("@mvarParentMe", mvarParentMe)
        myCommand.Parameters.AddWithValue("@mvarAccountName", mvarAccountName.ID)
        myCommand.Parameters.AddWithValue("@mvarFolioID", mvarFolioID)
        myCommand.Parameters.AddWithValue("@mvarInHouse", mvarInHouse)
        myCommand.Parameters.AddWithValue("@mvarDebitor", mvarDebitor)
        myCommand.Parameters.AddWithValue("@mvarDebitorOrigin", mvarDebitorOrigin)
        myCommand.Parameters.AddWithValue("@mvarGuestName", mvarGuestName)
        myCommand.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
        myCommand.Parameters.AddWithValue("@mvarDescription", mvarDescription)
        myCommand.Parameters.AddWithValue("@mvarDebit", mvarDebit)
        myCommand.Parameters.AddWithValue("@mvarCredit", mvarCredit)
        myCommand.Parameters.AddWithValue("@mvarCompress", mvarCompress)
        myCommand.Parameters.AddWithValue("@mvarTypeCode", mvarTypeCode)
        myCommand.Parameters.AddWithValue("@mvarNguoiDung", mvarNguoiDung.ID)
        myCommand.Parameters.AddWithValue("@mvarCapDo", mvarCapDo)
        ' The value GetServeDate leaves in mvarTGTN is what gets sent, on inserts and updates
        ' alike, and it stays in the field afterwards.
        BSHSubFunctions.GetServeDate(mvarTGTN, Me.DBWork)
        myCommand.Parameters.AddWithValue("@mvarTGTN", mvarTGTN)
        ' On insert both user columns get the same user: a new entry saved by user 12 is stored
        ' with 12 as @mvarNguoiDung and as @mvarNguoiDung2.
        If mvarID = 0 Then
            myCommand.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung.ID)
            BSHSubFunctions.GetServeDate(mvarTGTN2, Me.DBWork)
        Else
            myCommand.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung2.ID)
        End If
        myCommand.Parameters.AddWithValue("@mvarTGTN2", mvarTGTN2)
        myCommand.Parameters.AddWithValue("@mvarGhiChu", mvarGhiChu)
        myCommand.Parameters.AddWithValue("@mvarInvoice", mvarInvoice)
        myCommand.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        myCommand.Parameters.AddWithValue("@mvarFlagType", mvarFlagType)
        myCommand.Parameters.AddWithValue("@mvarCode1", mvarCode1)
        myCommand.Parameters.AddWithValue("@mvarCode2", mvarCode2)
        myCommand.Parameters.AddWithValue("@mvarStore1", mvarStore1)
        myCommand.Parameters.AddWithValue("@mvarStore2", mvarStore2)
        myCommand.Parameters.AddWithValue("@mvarAdjustment", mvarAdjustment)
        myCommand.Parameters.AddWithValue("@mvarStatusAccount", mvarStatusAccount)
        myCommand.Parameters.AddWithValue("@mvarInvoiceID", mvarInvoiceID)

        Try
            ' myTrans stays Nothing if BeginTransaction throws, which is why the rollback below
            ' checks it first.
            myTrans = Me.DBWork.BeginTransaction
            ' A SqlCommand run on a connection with an open local transaction must be enlisted in
            ' it, or ExecuteNonQuery throws.
            myCommand.Transaction = myTrans
            myCommand.ExecuteNonQuery()
            If mvarID = 0 Then
                ' The output value is converted to Integer under Option Strict Off; on an update
                ' mvarID is left as it was.
                mvarID = myCommand.Parameters("@mvarID").Value
            End If
            ' The commit comes before logging, so the tracking record is written outside the
            ' transaction and cannot undo the saved row.
            myTrans.Commit()

            If mvarIsSpyAction = True Then
                Dim TheoDoiHanhDong As New BSHotelSercurity.BSTheoDoiHanhDong
                TheoDoiHanhDong.DBWork = Me.DBWork
                TheoDoiHanhDong.DataIOMethod = Me.DataIOMethod
                ' The logged user is mvarNguoiDung, the same object whose ID was saved as the
                ' entry's user.
                TheoDoiHanhDong.Parent = mvarNguoiDung
                TheoDoiHanhDong.ObjectID = mvarID
                If Save = True Then
                    TheoDoiHanhDong.ActionID = CodeOfActionLogging.Update
                Else
                    TheoDoiHanhDong.ActionID = CodeOfActionLogging.Insert
                End If
                TheoDoiHanhDong.TableID = CodeOfTableLogging.DATA_AR_Details
                BSHSubFunctions.GetServeDate(TheoDoiHanhDong.NgayThang, Me.DBWork)
                ' The tracking Save's result is not checked; only an exception from it reaches the
                ' Catch below.
                TheoDoiHanhDong.Save()
            End If

            Return True
        Catch ex As Exception
            ' A committed or rolled-back SqlTransaction has no Connection, so Rollback runs only
            ' while the transaction is still open; a failure during logging after Commit therefore
            ' leaves the row saved and still returns False.
            If myTrans IsNot Nothing AndAlso myTrans.Connection IsNot Nothing Then myTrans.Rollback()
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Return False
        End Try
        myCommand = Nothing
    End Function
    '	Purpose : Save object to Access table.
    '	Input : None
    '	Return : True/False
    '	Side effect : none
    '	Comment : None
    '==========================================================================
    Public Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        ' Follows the SQL Save without a transaction or a tracking record, and IsAccess is not
        ' read; parameters are built before the Try, so an exception while building them reaches
        ' the caller.
        Dim myCommand As New System.Data.OleDb.OleDbCommand
        Dim myGetIDCommand As System.Data.OleDb.OleDbCommand
        If mvarID = 0 Then
            myCommand.CommandText = TableName & "_Insert"
        Else
            ' OleDb matches parameters by position, so @mvarID leads only on update and the insert
            ' procedure must start with @mvarParent; every later AddWithValue has to follow the
            ' procedure's own order.
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            myCommand.CommandText = TableName & "_Update"
        End If
        myCommand.Connection = Me.ACCWork
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Parameters.AddWithValue("@mvarParent", mvarParent)
        myCommand.Parameters.AddWithValue("@mvarParentMe", mvarParentMe)
        myCommand.Parameters.AddWithValue("@mvarAccountName", mvarAccountName.ID)
        myCommand.Parameters.AddWithValue("@mvarFolioID", mvarFolioID)
        myCommand.Parameters.AddWithValue("@mvarInHouse", mvarInHouse)
        myCommand.Parameters.AddWithValue("@mvarDebitor", mvarDebitor)
        myCommand.Parameters.AddWithValue("@mvarDebitorOrigin", mvarDebitorOrigin)
        myCommand.Parameters.AddWithValue("@mvarGuestName", mvarGuestName)
        myCommand.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
        myCommand.Parameters.AddWithValue("@mvarDescription", mvarDescription)
        myCommand.Parameters.AddWithValue("@mvarDebit", mvarDebit)
        myCommand.Parameters.AddWithValue("@mvarCredit", mvarCredit)
        myCommand.Parameters.AddWithValue("@mvarCompress", mvarCompress)
        myCommand.Parameters.AddWithValue("@mvarTypeCode", mvarTypeCode)
        myCommand.Parameters.AddWithValue("@mvarNguoiDung", mvarNguoiDung.ID)
        myCommand.Parameters.AddWithValue("@mvarCapDo", mvarCapDo)
        ' As on the SQL path, GetServeDate is handed DBWork, not ACCWork.
        BSHSubFunctions.GetServeDate(mvarTGTN, Me.DBWork)
        myCommand.Parameters.AddWithValue("@mvarTGTN", mvarTGTN)
        If mvarID = 0 Then
            myCommand.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung.ID)
            BSHSubFunctions.GetServeDate(mvarTGTN2, Me.DBWork)
        Else
            myCommand.Parameters.AddWithValue("@mvarNguoiDung2", mvarNguoiDung2.ID)
        End If
        myCommand.Parameters.AddWithValue("@mvarTGTN2", mvarTGTN2)
        myCommand.Parameters.AddWithValue("@mvarGhiChu", mvarGhiChu)
        myCommand.Parameters.AddWithValue("@mvarInvoice", mvarInvoice)
        myCommand.Parameters.AddWithValue("@mvarStatus", mvarStatus)
        myCommand.Parameters.AddWithValue("@mvarFlagType", mvarFlagType)
        myCommand.Parameters.AddWithValue("@mvarCode1", mvarCode1)
        myCommand.Parameters.AddWithValue("@mvarCode2", mvarCode2)
        myCommand.Parameters.AddWithValue("@mvarStore1", mvarStore1)
        myCommand.Parameters.AddWithValue("@mvarStore2", mvarStore2)
        myCommand.Parameters.AddWithValue("@mvarAdjustment", mvarAdjustment)
        myCommand.Parameters.AddWithValue("@mvarStatusAccount", mvarStatusAccount)
        myCommand.Parameters.AddWithValue("@mvarInvoiceID", mvarInvoiceID)

        Try
            myCommand.ExecuteNonQuery()
            If mvarID = 0 Then
                myGetIDCommand = New System.Data.OleDb.OleDbCommand
                myGetIDCommand.Connection = Me.ACCWork
                ' @@IDENTITY returns the last autonumber made on this connection, so it is run
                ' right after the insert and on the same ACCWork connection.
                myGetIDCommand.CommandText = "SELECT @@IDENTITY "
                Try
                    ' The scalar becomes Integer under Option Strict Off; if this inner call
                    ' fails, a message is shown, mvarID stays 0 and the method still returns True.
                    mvarID = myGetIDCommand.ExecuteScalar
                    myGetIDCommand = Nothing
                Catch ex As Exception
                    myGetIDCommand = Nothing
                    MessageBox.Show(ex.Message.ToString & "Can't get object's ID after inserted to database", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End Try
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Return False
        End Try
        myCommand = Nothing
    End Function
    '=====================================================================
    Public Function ShowToListView(ByRef Lv As Object) As Boolean
        ' Lv may be a ListView, which gets a new row with one blank subitem per column, or a
        ' ListViewItem, which is filled in place; anything else fails the cast and the method
        ' returns False after a message.
        Try
            Dim myListView As ListView
            Dim Lvs As ListViewItem
            If TypeOf Lv Is ListView Then
                myListView = Lv
                ' Items.Add gives the row its text subitem and the loop adds Columns.Count more,
                ' so with 8 columns the row has 9 subitems and index 7 is in range.
                Lvs = myListView.Items.Add("")
                For i As Integer = 1 To myListView.Columns.Count
                    Lvs.SubItems.Add("")
                Next
            Else
                ' An item passed directly must already have enough subitems for its list's column
                ' count, or the SubItems index throws.
                Lvs = Lv
                myListView = Lvs.ListView
            End If
            With Lvs
                ' The row keeps a reference to this object, so code handling the list can get the
                ' entry back from the item.
                .Tag = Me
                ' The column count decides how many fields are written, each case adding one to
                ' the previous; with 0 or more than 8 columns no case matches and only Tag is set.
                Select Case myListView.Columns.Count
                    Case 1 'NGHIỆP VỤ
                        .Text = mvarAccountName.AccountName
                    Case 2 'SỐ MÃ NGHIỆP VỤ
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                    Case 3 'TÊN THANH TOÁN 
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                    Case 4 'Ngày tháng
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        ' The Date value becomes text through Visual Basic conversion under Option
                        ' Strict Off, which shows no time for a midnight value.
                        .SubItems(3).Text = mvarNgayThang.Date
                    Case 5 'Giờ
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        ' Hour and Minute are joined without padding, so 09:05 shows as "9:5" and
                        ' 14:30 as "14:30".
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                    Case 6 'Giá trị
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                        .SubItems(5).Text = mvarDebit.ToString(FORMAT_NUMBER)
                    Case 7 'OTHER
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                        .SubItems(5).Text = mvarDebit.ToString(FORMAT_NUMBER)
                        .SubItems(6).Text = mvarAdjustment
                    Case 8 'OTHER
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                        .SubItems(5).Text = mvarDebit.ToString(FORMAT_NUMBER)
                        .SubItems(6).Text = mvarAdjustment
                        .SubItems(7).Text = mvarInvoice
                End Select
            End With
            Lvs = Nothing
            myListView = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)

        End Try
    End Function

    Public Function ShowToListView(ByRef Lv As Object, ByVal nPos As Integer) As Boolean
        ' Rewrites the existing row at index nPos instead of adding one; an nPos outside the list
        ' throws and returns False, and when Lv is a ListViewItem nPos is ignored.
        Try
            Dim myListView As ListView
            Dim Lvs As ListViewItem
            If TypeOf Lv Is ListView Then
                myListView = Lv
                Lvs = myListView.Items(nPos)
            Else
                Lvs = Lv
                myListView = Lvs.ListView
            End If
            With Lvs
                .Tag = Me
                ' The cases match those of the other overload field for field, so a column change
                ' has to be made in both.
                Select Case myListView.Columns.Count
                    Case 1 'NGHIỆP VỤ
                        .Text = mvarAccountName.AccountName
                    Case 2 'SỐ MÃ NGHIỆP VỤ
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                    Case 3 'TÊN THANH TOÁN 
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                    Case 4 'Ngày tháng
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                    Case 5 'Giờ
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                    Case 6 'Giá trị
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                        .SubItems(5).Text = mvarDebit.ToString(FORMAT_NUMBER)
                    Case 7 'OTHER
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                        .SubItems(5).Text = mvarDebit.ToString(FORMAT_NUMBER)
                        .SubItems(6).Text = mvarAdjustment

                    Case 8 'OTHER
                        .Text = mvarAccountName.AccountName
                        .SubItems(1).Text = mvarAccountName.AccountNumber
                        .SubItems(2).Text = mvarGuestName
                        .SubItems(3).Text = mvarNgayThang.Date
                        .SubItems(4).Text = mvarNgayThang.Hour & ":" & mvarNgayThang.Minute
                        .SubItems(5).Text = mvarDebit.ToString(FORMAT_NUMBER)
                        .SubItems(6).Text = mvarAdjustment
                        .SubItems(7).Text = mvarInvoice
                End Select
            End With
            Lvs = Nothing
            myListView = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)

        End Try
    End Function

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy: the clone shares the account object and both user
    ''' objects with the original, so setting the clone's AccountName.ID also changes the
    ''' original's. Fields from the base class are copied too, so the clone keeps this object's
    ''' TableName.
    ''' </summary>
    Public Function Copy(Optional ByVal IsAccess As Boolean = False, Optional ByVal IsSave As Boolean = False) As BARDetails
        Try
            Copy = MemberwiseClone()
            mvarCount = mvarCount + 1
            Copy.mvarCountMe = mvarCount
            ' Resetting the key makes the clone's Save insert a new row: copying entry 57 with
            ' IsSave True leaves the original at 57 and gives the clone the ID the insert returns.
            Copy.ID = 0
            ' The clone's Save result is not checked, so a failed save still returns the clone
            ' with ID 0; an exception before Copy is assigned returns Nothing.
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
    '	Purpose : Delete object from SQL table.
    '	Input : None
    '	Return : True/False
    '	Side effect : none
    '	Comment : None
    '==========================================================================
    Public Overrides Function Delete() As Boolean
        ' mvarID is not reset after the delete, so a later Save on this object goes down the
        ' update path; an exception shows the message and returns False by default.
        Dim myCommand As New SqlCommand
        If mvarID <> 0 Then
            myCommand.CommandText = TableName & "_Delete"
            myCommand.Connection = Me.DBWork
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            Try
                myCommand.ExecuteNonQuery()
                ' The tracking record is written only after the delete has run, and not in a
                ' transaction with it.
                If mvarIsSpyAction = True Then
                    Dim TheoDoiHanhDong As New BSHotelSercurity.BSTheoDoiHanhDong
                    TheoDoiHanhDong.DBWork = Me.DBWork
                    TheoDoiHanhDong.DataIOMethod = Me.DataIOMethod
                    TheoDoiHanhDong.Parent = mvarNguoiDung
                    TheoDoiHanhDong.ObjectID = mvarID
                    TheoDoiHanhDong.ActionID = CodeOfActionLogging.Delete
                    TheoDoiHanhDong.TableID = CodeOfTableLogging.DATA_AR_Details
                    BSHSubFunctions.GetServeDate(TheoDoiHanhDong.NgayThang, Me.DBWork)
                    TheoDoiHanhDong.Save()
                End If
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        Else
            Return True
        End If
        myCommand = Nothing
    End Function
    '	Purpose : Delete object from Access table.
    '	Input : None
    '	Return : True/False
    '	Side effect : none
    '	Comment : None
    '==========================================================================
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        ' Same as Delete but over ACCWork, with no tracking record and an explicit False on error.
        Dim myCommand As New System.Data.OleDb.OleDbCommand
        If mvarID <> 0 Then
            myCommand.CommandText = TableName & "_Delete"
            myCommand.Connection = Me.ACCWork
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.Parameters.AddWithValue("@mvarID", mvarID)
            Try
                myCommand.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return False
            End Try
        Else
            Return True
        End If
        myCommand = Nothing
    End Function

    ''' <summary>
    ''' Unlike Delete, writes no tracking record even when IsSpyAction is True; an exception shows
    ''' the message and returns False by default.
    ''' </summary>
    Public Function DeleteByParent() As Boolean
        Dim myCommand As New SqlCommand
        ' A Parent of 0 skips the call. The procedure is given only mvarParent. It
        ' removes whatever the _Delete_ByParent procedure matches for that parent.
        If mvarParent <> 0 Then
            myCommand.CommandText = TableName & "_Delete_ByParent"
            myCommand.Connection = Me.DBWork
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.Parameters.AddWithValue("@mvarParent", mvarParent)
            Try
                myCommand.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        Else
            Return True
        End If
        myCommand = Nothing
    End Function

    ''' <summary>
    ''' Same rule as the SQL version, over ACCWork, returning False explicitly on error.
    ''' </summary>
    Public Function DeleteByParent(ByRef IsAccess As Boolean) As Boolean
        Dim myCommand As New System.Data.OleDb.OleDbCommand
        ' A Parent of 0 skips the call; the rows removed are chosen by mvarParent on
        ' the Access connection.
        If mvarParent <> 0 Then
            myCommand.CommandText = TableName & "_Delete_ByParent"
            myCommand.Connection = Me.ACCWork
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.Parameters.AddWithValue("@mvarParent", mvarParent)
            Try
                myCommand.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return False
            End Try
        Else
            Return True
        End If
        myCommand = Nothing
    End Function

    ''' <summary>
    ''' Each construction takes the next number from the shared counter; TableName starts at
    ''' TABLE_AR_Details, from which every procedure name is built.
    ''' </summary>
    Public Sub New()
        mvarCount = mvarCount + 1
        mvarCountMe = mvarCount
        TableName = TABLE_AR_Details
    End Sub

    ''' <summary>
    ''' The default table name is set and then replaced by Table, so every procedure name follows
    ''' the argument: passing "T" makes Load run "T_Load" and Save run "T_Insert" or "T_Update".
    ''' </summary>
    Public Sub New(ByVal Table As String)
        mvarCount = mvarCount + 1
        mvarCountMe = mvarCount
        TableName = TABLE_AR_Details
        TableName = Table
    End Sub
End Class
