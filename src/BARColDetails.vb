' Holds a sorted, keyed set of BARDetails objects and fills it from SQL Server stored procedures.
' Each Load or Import method runs one procedure on DBWork and buffers every row as an object
' array. It then closes the reader and turns each row into a BARDetails through GetObject or
' GetObjectImport, appending it with Add(mObj); GetObject also loads the account and the two
' NguoiDung records. The collection's connection, table name, I/O method, title and report file
' name are copied onto every item, so they must be set before loading. Save and Delete pass over
' the items in key order, and errors show in a message box instead of being raised.
Option Strict Off
Option Explicit On

Public Class BARColDetails
    Inherits BLData60.BNHBaseDataClass
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' Keyed store for all items. Enumeration, Item(nPos) and the Save and Delete loops see the
    ''' values in ascending key order. All keys in one list must be comparable with each other, so
    ''' mixing key kinds across the Add overloads can make Add fail.
    ''' </summary>
    Private mCol As New SortedList

    ''' <summary>
    ''' Keys the item by its Count value and pairs with Remove(mObj). A duplicate key or a failed
    ''' comparison raises inside SortedList.Add. The message is shown and the item is left out, with
    ''' no signal to the caller.
    ''' </summary>
    Public Sub Add(ByRef mObj As AccountReceivable.BARDetails)
        Try
            mCol.Add(mObj.Count, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private mvarIsSaveInput As Boolean
    Public Property IsSaveInput() As Boolean
        Get
            IsSaveInput = mvarIsSaveInput
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSaveInput = Value
        End Set
    End Property

    Private mvarNguoiDung As BNH_SECURYTY05.BSNguoiDung
    Public Property NguoiDung() As BNH_SECURYTY05.BSNguoiDung
        Get
            NguoiDung = mvarNguoiDung
        End Get
        Set(ByVal Value As BNH_SECURYTY05.BSNguoiDung)
            mvarNguoiDung = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied onto each new item only when it is not Nothing; otherwise the item keeps its own
    ''' default.
    ''' </summary>
    Private mvarReportFileName As String
    Public Property ReportFileName() As String
        Get
            ReportFileName = mvarReportFileName
        End Get
        Set(ByVal Value As String)
            mvarReportFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' When set, replaces the default table name of each item's AccountName before GetObject loads
    ''' it; Nothing leaves that default in place.
    ''' </summary>
    Private mvarTableNameAccountName As String
    Public Property TableNameAccountName() As String
        Get
            TableNameAccountName = mvarTableNameAccountName
        End Get
        Set(ByVal Value As String)
            mvarTableNameAccountName = Value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as TableNameAccountName, applied to each item's NguoiDung before its Load.
    ''' </summary>
    Private mvarTableNameNguoiDung As String
    Public Property TableNameNguoiDung() As String
        Get
            TableNameNguoiDung = mvarTableNameNguoiDung
        End Get
        Set(ByVal Value As String)
            mvarTableNameNguoiDung = Value
        End Set
    End Property

    ''' <summary>
    ''' Same rule again, applied to each item's NguoiDung2.
    ''' </summary>
    Private mvarTableNameNguoiDung2 As String
    Public Property TableNameNguoiDung2() As String
        Get
            TableNameNguoiDung2 = mvarTableNameNguoiDung2
        End Get
        Set(ByVal Value As String)
            mvarTableNameNguoiDung2 = Value
        End Set
    End Property

    ''' <summary>
    ''' The key is ColCount, which pairs with Remove(mObj, ColCount). A ColCount already in the
    ''' list is refused.
    ''' </summary>
    Public Sub Add(ByRef mObj As AccountReceivable.BARDetails, ByRef ColCount As Integer)
        Try
            mCol.Add(ColCount, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Any non-null key is accepted, but it is compared with the keys already present, so it must
    ''' be of a kind comparable with them.
    ''' </summary>
    Public Sub Add(ByRef mObj As AccountReceivable.BARDetails, ByRef Key As Object)
        Try
            mCol.Add(Key, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The Boolean only picks this overload and its value is never read; the key is always mObj.ID.
    ''' Pair it with Remove(mObj, KeyID).
    ''' </summary>
    Public Sub Add(ByRef mObj As AccountReceivable.BARDetails, ByRef KeyID As Boolean)
        Try
            mCol.Add(mObj.ID, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one item from a ten-column import row. Columns 0 and 1 fill the account name and
    ''' number, 2 to 4 the guest, folio and InHouse, 5 both Debitor and DebitorOrigin, 6 the date, 7
    ''' Debit, 8 Invoice and 9 the account ID. The account is not loaded here, and ID keeps its
    ''' default. With Option Strict Off each value converts implicitly, so a value that can't
    ''' convert throws, and the caller skips the row because False is returned.
    ''' </summary>
    Private Function GetObjectImport(ByRef mObj As AccountReceivable.BARDetails, ByRef mRow As Object) As Boolean
        Try
            ' mObj is ByRef, so the caller receives this new instance; a fresh one is made on
            ' every call.
            mObj = New BARDetails
            mObj.DBWork = Me.DBWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title
            If Not Me.ReportFileName Is Nothing Then mObj.ReportFileName = Me.ReportFileName

            mObj.AccountName.AccountName = IIf(Not IsDBNull(mRow(0)), mRow(0), "")
            mObj.AccountName.AccountNumber = IIf(Not IsDBNull(mRow(1)), mRow(1), "")
            mObj.GuestName = IIf(Not IsDBNull(mRow(2)), mRow(2), "")
            mObj.FolioID = IIf(Not IsDBNull(mRow(3)), mRow(3), 0)
            mObj.InHouse = IIf(Not IsDBNull(mRow(4)), mRow(4), 0)
            mObj.Debitor = IIf(Not IsDBNull(mRow(5)), mRow(5), 0)
            mObj.DebitorOrigin = IIf(Not IsDBNull(mRow(5)), mRow(5), 0)
            mObj.NgayThang = IIf(Not IsDBNull(mRow(6)), mRow(6), ZENLETEC_MIN_DATE)
            mObj.Debit = IIf(Not IsDBNull(mRow(7)), mRow(7), 0)
            ' Math.Round uses banker's rounding by default, so a Debit of 10.125 becomes 10.12,
            ' not 10.13.
            mObj.Debit = System.Math.Round(mObj.Debit, 2)
            mObj.Invoice = IIf(Not IsDBNull(mRow(8)), mRow(8), "")
            mObj.AccountName.ID = IIf(Not IsDBNull(mRow(9)), mRow(9), 0)

            GetObjectImport = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Column order must match what the load procedures return: 30 columns, 0 to 29. A DBNull
    ''' becomes 0, "" or 1/1/1900.
    ''' </summary>
    Private Function GetObject(ByRef mObj As AccountReceivable.BARDetails, ByRef mRow As Object) As Boolean
        ' Every field is filled from the row before the related records are loaded, because the
        ' three Load calls below depend on the IDs read from columns 3, 15 and 18.
        Try
            mObj = New BARDetails
            mObj.DBWork = Me.DBWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title
            If Not Me.ReportFileName Is Nothing Then mObj.ReportFileName = Me.ReportFileName

            mObj.ID = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)
            mObj.Parent = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.ParentMe = IIf(Not IsDBNull(mRow(2)), mRow(2), 0)
            mObj.AccountName.ID = IIf(Not IsDBNull(mRow(3)), mRow(3), 0)
            mObj.FolioID = IIf(Not IsDBNull(mRow(4)), mRow(4), 0)
            mObj.InHouse = IIf(Not IsDBNull(mRow(5)), mRow(5), 0)
            mObj.Debitor = IIf(Not IsDBNull(mRow(6)), mRow(6), 0)
            mObj.DebitorOrigin = IIf(Not IsDBNull(mRow(7)), mRow(7), 0)
            mObj.GuestName = IIf(Not IsDBNull(mRow(8)), mRow(8), "")
            mObj.NgayThang = IIf(Not IsDBNull(mRow(9)), mRow(9), ZENLETEC_MIN_DATE)
            mObj.Description = IIf(Not IsDBNull(mRow(10)), mRow(10), "")
            mObj.Debit = IIf(Not IsDBNull(mRow(11)), mRow(11), 0)
            mObj.Credit = IIf(Not IsDBNull(mRow(12)), mRow(12), 0)
            mObj.Compress = IIf(Not IsDBNull(mRow(13)), mRow(13), 0)
            mObj.TypeCode = IIf(Not IsDBNull(mRow(14)), mRow(14), 0)
            mObj.NguoiDung.ID = IIf(Not IsDBNull(mRow(15)), mRow(15), 0)
            mObj.CapDo = IIf(Not IsDBNull(mRow(16)), mRow(16), 0)
            mObj.TGTN = IIf(Not IsDBNull(mRow(17)), mRow(17), ZENLETEC_MIN_DATE)
            mObj.NguoiDung2.ID = IIf(Not IsDBNull(mRow(18)), mRow(18), 0)
            mObj.TGTN2 = IIf(Not IsDBNull(mRow(19)), mRow(19), ZENLETEC_MIN_DATE)
            mObj.GhiChu = IIf(Not IsDBNull(mRow(20)), mRow(20), "")
            mObj.Invoice = IIf(Not IsDBNull(mRow(21)), mRow(21), "")
            mObj.FlagType = IIf(Not IsDBNull(mRow(22)), mRow(22), 0)
            mObj.Code1 = IIf(Not IsDBNull(mRow(23)), mRow(23), "")
            mObj.Code2 = IIf(Not IsDBNull(mRow(24)), mRow(24), "")
            mObj.Store1 = IIf(Not IsDBNull(mRow(25)), mRow(25), 0)
            mObj.Store2 = IIf(Not IsDBNull(mRow(26)), mRow(26), 0)
            mObj.Adjustment = IIf(Not IsDBNull(mRow(27)), mRow(27), "")
            mObj.StatusAccount = IIf(Not IsDBNull(mRow(28)), mRow(28), 0)
            mObj.InvoiceID = IIf(Not IsDBNull(mRow(29)), mRow(29), 0)

            ' Each related object gets the collection's connection and I/O method before Load. An
            ' ID of 0, including one that came from DBNull, skips the Load and leaves just the ID
            ' set. Each row can therefore cost up to three extra queries.
            mObj.AccountName.DBWork = Me.DBWork
            mObj.AccountName.DataIOMethod = Me.DataIOMethod
            If Not Me.TableNameAccountName Is Nothing Then mObj.AccountName.TableName = Me.TableNameAccountName
            If mObj.AccountName.ID > 0 Then mObj.AccountName.Load()

            mObj.NguoiDung.DBWork = Me.DBWork
            mObj.NguoiDung.DataIOMethod = Me.DataIOMethod
            If Not Me.TableNameNguoiDung Is Nothing Then mObj.NguoiDung.TableName = Me.TableNameNguoiDung
            If mObj.NguoiDung.ID > 0 Then mObj.NguoiDung.Load()

            mObj.NguoiDung2.DBWork = Me.DBWork
            mObj.NguoiDung2.DataIOMethod = Me.DataIOMethod
            If Not Me.TableNameNguoiDung2 Is Nothing Then mObj.NguoiDung2.TableName = Me.TableNameNguoiDung2
            If mObj.NguoiDung2.ID > 0 Then mObj.NguoiDung2.Load()
            ' Reached only if every Load returned without an exception; otherwise the caller does
            ' not add this row.
            GetObject = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Runs TableName &amp; "_Load_All" with no parameters and appends to whatever the list already
    ''' holds. Nothing is cleared first, so keys already present are refused by Add. prg is
    ''' late-bound: any object with settable Maximum and Value, such as a ProgressBar, can show
    ''' progress, and it is reset to 0 at the end. Returns False when the command or reader throws.
    ''' </summary>
    Public Function LoadAll(Optional ByRef prg As Object = Nothing) As Boolean
        Dim cmdTemp As New SqlClient.SqlCommand
        Dim drTemp As SqlClient.SqlDataReader

        Dim mRow As Object
        Dim mData As System.Collections.ArrayList

        Dim mObj As BARDetails
        Try


            cmdTemp.CommandText = Me.TableName & "_Load_All"
            cmdTemp.Connection = Me.DBWork
            cmdTemp.CommandType = CommandType.StoredProcedure

            drTemp = cmdTemp.ExecuteReader()

            mData = New ArrayList

            Do While drTemp.Read
                ' A new array per row is needed because mData keeps a reference to each one;
                ' reusing a single array would leave every entry holding the last row.
                Dim mRowArray(0 To drTemp.FieldCount - 1) As Object
                drTemp.GetValues(mRowArray)
                mData.Add(mRowArray)
                mRowArray = Nothing
            Loop

            ' Closed before the items are built because GetObject runs more Load calls on DBWork.
            ' A SqlConnection can't run another command while a reader is open on it unless
            ' multiple active result sets are enabled.
            drTemp.Close()

            If Not prg Is Nothing Then
                ' Maximum comes from the buffered row count, so the bar advances one step per row
                ' converted.
                prg.Maximum = mData.Count
                prg.Value = 0
            End If

            For Each mRow In mData
                ' A row that GetObject fails on is skipped; the loop continues and the method
                ' still returns True.
                If Me.GetObject(mObj, mRow) Then Me.Add(mObj)
                If Not prg Is Nothing Then prg.Value = prg.Value + 1
                mObj = Nothing
            Next

            If Not prg Is Nothing Then prg.Value = 0
            LoadAll = True
        Catch ex As Exception
            ' drTemp is still Nothing if the failure came before ExecuteReader returned; the check
            ' keeps the handler from throwing.
            If Not drTemp Is Nothing Then drTemp.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Follows LoadAll but calls the fixed procedure AR_Details_ImportFromFO, whatever TableName
    ''' is. It passes two dates, both defaulting to ZENLETEC_MIN_DATE, and converts the ten-column
    ''' rows with GetObjectImport. Items arrive with ID at its default and are keyed by Count.
    ''' </summary>
    Public Function ImportAllFromFO(Optional ByVal dNgayDau As Date = ZENLETEC_MIN_DATE, _
                                    Optional ByVal dNgayCuoi As Date = ZENLETEC_MIN_DATE, _
                                    Optional ByRef prg As Object = Nothing) As Boolean
        Dim cmdTemp As New SqlClient.SqlCommand
        Dim drTemp As SqlClient.SqlDataReader

        Dim mRow As Object
        Dim mData As System.Collections.ArrayList

        Dim mObj As BARDetails
        Try


            cmdTemp.CommandText = "AR_Details_ImportFromFO"
            cmdTemp.Connection = Me.DBWork
            cmdTemp.CommandType = CommandType.StoredProcedure
            cmdTemp.Parameters.AddWithValue("@mvarNgayDau", dNgayDau)
            cmdTemp.Parameters.AddWithValue("@mvarNgayCuoi", dNgayCuoi)

            drTemp = cmdTemp.ExecuteReader()

            mData = New ArrayList

            Do While drTemp.Read
                Dim mRowArray(0 To drTemp.FieldCount - 1) As Object
                drTemp.GetValues(mRowArray)
                mData.Add(mRowArray)
                mRowArray = Nothing
            Loop

            drTemp.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mData.Count
                prg.Value = 0
            End If

            For Each mRow In mData
                If Me.GetObjectImport(mObj, mRow) Then Me.Add(mObj)
                If Not prg Is Nothing Then prg.Value = prg.Value + 1
                mObj = Nothing
            Next

            If Not prg Is Nothing Then prg.Value = 0
            ImportAllFromFO = True
        Catch ex As Exception
            If Not drTemp Is Nothing Then drTemp.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new collection holding the loaded items whose Parent equals ParentID, in key
    ''' order; nothing is read from the database. The items are the same instances, so a change
    ''' through either collection shows in both. This method copies none of DBWork, DataIOMethod or
    ''' the table-name properties onto the result, which is empty, not Nothing, when no item
    ''' matches.
    ''' </summary>
    Public Function FindAllChildrent(ByRef ParentID As Integer) As AccountReceivable.BARColDetails
        Try
            Dim mObj As BARDetails
            FindAllChildrent = New BARColDetails
            For Each mObj In mCol.Values
                If mObj.Parent = ParentID Then FindAllChildrent.Add(mObj)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Calls the fixed procedure DATA_ARDetails_Load_ByAccountName with the account ID, so
    ''' TableName does not choose the procedure here; the rest follows LoadAll.
    ''' </summary>
    Public Function LoadByAccountName(ByRef nIDAccount As Integer, Optional ByRef prg As Object = Nothing) As Boolean
        Dim cmdTemp As New SqlClient.SqlCommand
        Dim drTemp As SqlClient.SqlDataReader

        Dim mRow As Object
        Dim mData As System.Collections.ArrayList

        Dim mObj As BARDetails
        Try


            cmdTemp.CommandText = "DATA_ARDetails_Load_ByAccountName"
            cmdTemp.Connection = Me.DBWork
            cmdTemp.Parameters.AddWithValue("@mvarAccountName", nIDAccount)
            cmdTemp.CommandType = CommandType.StoredProcedure

            drTemp = cmdTemp.ExecuteReader()

            mData = New ArrayList

            Do While drTemp.Read
                Dim mRowArray(0 To drTemp.FieldCount - 1) As Object
                drTemp.GetValues(mRowArray)
                mData.Add(mRowArray)
                mRowArray = Nothing
            Loop

            drTemp.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mData.Count
                prg.Value = 0
            End If

            For Each mRow In mData
                If Me.GetObject(mObj, mRow) Then Me.Add(mObj)
                If Not prg Is Nothing Then prg.Value = prg.Value + 1
                mObj = Nothing
            Next

            If Not prg Is Nothing Then prg.Value = 0
            LoadByAccountName = True
        Catch ex As Exception
            If Not drTemp Is Nothing Then drTemp.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadByParent(ByRef Parent As Integer, Optional ByRef prg As Object = Nothing) As Boolean
        Dim cmdTemp As New SqlClient.SqlCommand
        Dim drTemp As SqlClient.SqlDataReader

        Dim mRow As Object
        Dim mData As System.Collections.ArrayList

        Dim mObj As BARDetails
        Try


            cmdTemp.CommandText = Me.TableName & "_Load_ByParent"
            cmdTemp.Connection = Me.DBWork
            cmdTemp.Parameters.AddWithValue("@mvarParent", Parent)
            cmdTemp.CommandType = CommandType.StoredProcedure

            drTemp = cmdTemp.ExecuteReader()

            mData = New ArrayList

            Do While drTemp.Read
                Dim mRowArray(0 To drTemp.FieldCount - 1) As Object
                drTemp.GetValues(mRowArray)
                mData.Add(mRowArray)
                mRowArray = Nothing
            Loop

            drTemp.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mData.Count
                prg.Value = 0
            End If

            For Each mRow In mData
                If Me.GetObject(mObj, mRow) Then Me.Add(mObj)
                If Not prg Is Nothing Then prg.Value = prg.Value + 1
                mObj = Nothing
            Next

            If Not prg Is Nothing Then prg.Value = 0
            LoadByParent = True
        Catch ex As Exception
            If Not drTemp Is Nothing Then drTemp.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Date range for one account, through the fixed procedure
    ''' DATA_ARDetails_Load_ByNgayThangAccountName. The ByRef dates are only passed as parameters
    ''' and are not changed.
    ''' </summary>
    Public Function LoadByNgayThang(ByVal nIDAccount As Integer, _
                                    ByRef NgayDau As Date, _
                                    ByRef NgayCuoi As Date, _
                                    Optional ByRef prg As Object = Nothing) As Boolean
        Dim cmdTemp As New SqlClient.SqlCommand
        Dim drTemp As SqlClient.SqlDataReader

        Dim mRow As Object
        Dim mData As System.Collections.ArrayList

        Dim mObj As BARDetails
        Try

            cmdTemp.CommandText = "DATA_ARDetails_Load_ByNgayThangAccountName"
            cmdTemp.Connection = Me.DBWork
            cmdTemp.Parameters.AddWithValue("@mvarNgayDau", NgayDau)
            cmdTemp.Parameters.AddWithValue("@mvarNgayCuoi", NgayCuoi)
            cmdTemp.Parameters.AddWithValue("@mvarAccountName", nIDAccount)
            cmdTemp.CommandType = CommandType.StoredProcedure

            drTemp = cmdTemp.ExecuteReader()

            mData = New ArrayList

            Do While drTemp.Read
                Dim mRowArray(0 To drTemp.FieldCount - 1) As Object
                drTemp.GetValues(mRowArray)
                mData.Add(mRowArray)
                mRowArray = Nothing
            Loop

            drTemp.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mData.Count
                prg.Value = 0
            End If

            For Each mRow In mData
                If Me.GetObject(mObj, mRow) Then Me.Add(mObj)
                If Not prg Is Nothing Then prg.Value = prg.Value + 1
                mObj = Nothing
            Next

            If Not prg Is Nothing Then prg.Value = 0
            LoadByNgayThang = True
        Catch ex As Exception
            If Not drTemp Is Nothing Then drTemp.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' The overload without an account calls TableName &amp; "_Load_ByNgayThang" instead. An
    ''' Integer first argument selects the other overload.
    ''' </summary>
    Public Function LoadByNgayThang(ByRef NgayDau As Date, _
                                    ByRef NgayCuoi As Date, _
                                    Optional ByRef prg As Object = Nothing) As Boolean
        Dim cmdTemp As New SqlClient.SqlCommand
        Dim drTemp As SqlClient.SqlDataReader

        Dim mRow As Object
        Dim mData As System.Collections.ArrayList

        Dim mObj As BARDetails
        Try


            cmdTemp.CommandText = Me.TableName & "_Load_ByNgayThang"
            cmdTemp.Connection = Me.DBWork
            cmdTemp.Parameters.AddWithValue("@mvarNgayDau", NgayDau)
            cmdTemp.Parameters.AddWithValue("@mvarNgayCuoi", NgayCuoi)
            cmdTemp.CommandType = CommandType.StoredProcedure

            drTemp = cmdTemp.ExecuteReader()

            mData = New ArrayList

            Do While drTemp.Read
                Dim mRowArray(0 To drTemp.FieldCount - 1) As Object
                drTemp.GetValues(mRowArray)
                mData.Add(mRowArray)
                mRowArray = Nothing
            Loop

            drTemp.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mData.Count
                prg.Value = 0
            End If

            For Each mRow In mData
                If Me.GetObject(mObj, mRow) Then Me.Add(mObj)
                If Not prg Is Nothing Then prg.Value = prg.Value + 1
                mObj = Nothing
            Next

            If Not prg Is Nothing Then prg.Value = 0
            LoadByNgayThang = True
        Catch ex As Exception
            If Not drTemp Is Nothing Then drTemp.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Deletes each item by the path that matches its DataIOMethod, passing True for stored
    ''' procedures. An item with any other method is not deleted in the database but is still
    ''' dropped by RemoveAll. If any item throws, RemoveAll is not reached, items already deleted
    ''' stay in the list, and False is returned.
    ''' </summary>
    Public Overrides Function [Delete]() As Boolean
        Try
            Dim mObj As BARDetails
            For Each mObj In mCol.Values
                If mObj.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_Store_Procedures Then
                    mObj.Delete(True)
                ElseIf mObj.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_SQLString Then
                    mObj.Delete()
                End If
            Next
            RemoveAll()
            Delete = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Saves the items one at a time in key order, with no transaction opened here. An exception
    ''' stops the loop, leaves earlier saves in place and returns False. Items whose DataIOMethod
    ''' matches neither value are skipped.
    ''' </summary>
    Public Overrides Function Save() As Boolean
        Dim mObj As BARDetails
        Try
            For Each mObj In mCol.Values
                If mObj.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_Store_Procedures Then
                    mObj.Save(True)
                ElseIf mObj.DataIOMethod = BLData60.BNHEnumData.BNHDatabeseIOMethod.IO_SQLString Then
                    mObj.Save()
                End If
            Next
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


    ''' <summary>
    ''' Looks up by key. SortedList returns Nothing for a missing key, while a Nothing key raises
    ''' and is shown in a message box. The Integer overload below wins for any Integer argument, so
    ''' an integer key such as a Count or ID must be passed as Object to reach this one.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As AccountReceivable.BARDetails
        Get
            Try
                Item = mCol.Item(vntIndexKey)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Zero-based position in key order, found by walking the values, so a call can take up to
    ''' Count steps. A position below 0 or not below Count returns Nothing. Example: with keys 3, 7
    ''' and 9, Item(1) returns the item under key 7.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nPos As Integer) As AccountReceivable.BARDetails
        Get
            Dim mobj As BARDetails
            Dim i As Integer
            Try
                For Each mobj In Me
                    If i = nPos Then
                        Item = mobj
                        Exit For
                    End If
                    i += 1
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Yields only the values, in ascending key order; For Each over this collection, Item(nPos),
    ''' FindByID and TotalAmount all rely on it. Changing the list while it is being enumerated
    ''' raises.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.Values.GetEnumerator
    End Function

    ''' <summary>
    ''' Removes by mObj.Count, matching Add(mObj). SortedList.Remove ignores a key that is not
    ''' present, so the caller is not told when the item was absent.
    ''' </summary>
    Public Sub Remove(ByRef mObj As AccountReceivable.BARDetails)
        Try
            mCol.Remove(mObj.Count)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Matches Add(mObj, KeyID); the Boolean's value isn't read.
    ''' </summary>
    Public Sub Remove(ByRef mObj As AccountReceivable.BARDetails, ByRef KeyID As Boolean)
        Try
            mCol.Remove(mObj.ID)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Only ColCount is used as the key; mObj is not read.
    ''' </summary>
    Public Sub Remove(ByRef mObj As AccountReceivable.BARDetails, ByRef ColCount As Integer)
        Try
            mCol.Remove(ColCount)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub Remove(ByRef Key As Object)
        Try
            mCol.Remove(Key)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' TableName sets the procedure prefixes for LoadAll, LoadByParent and the date-only
    ''' LoadByNgayThang, and it is copied onto every item.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.TableName = TABLE_AR_Details
    End Sub

    Public Sub New(ByVal Table As String)
        MyBase.New()
        ' The default is assigned and then replaced, so TableName always ends up equal to Table,
        ' even when Table is Nothing.
        Me.TableName = TABLE_AR_Details
        Me.TableName = Table
    End Sub

    ''' <summary>
    ''' Clears the combo first, then adds the item objects themselves in key order. Each entry shows
    ''' the item's ToString unless DisplayMember is set. Setting mObj to Nothing does not affect the
    ''' entry already added.
    ''' </summary>
    Public Overridable Function ShowToComboBox( _
        ByRef cbShow As System.Windows.Forms.ComboBox _
    ) As Boolean
        Try
            Dim mObj As BARDetails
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
    ''' Linear scan in key order that returns the first item whose ID matches, or Nothing when none
    ''' does. It works whatever key the items were added under.
    ''' </summary>
    Public Function FindByID( _
       ByRef ID As Integer _
    ) As BARDetails
        Try
            Dim mObj As BARDetails
            For Each mObj In Me
                If mObj.ID = ID Then
                    FindByID = mObj
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


    ''' <summary>
    ''' Clears only the in-memory list; unlike Delete, no database rows are touched.
    ''' </summary>
    Public Sub RemoveAll()
        mCol.Clear()
    End Sub

    ''' <summary>
    ''' Sums Debit minus Credit over every item and is recomputed on each read; an empty list gives
    ''' 0. Example: one item with debit 100 and credit 0 and another with debit 50 and credit 30
    ''' give 100 + 20 = 120.
    ''' </summary>
    Public ReadOnly Property TotalAmount() As Double
        Get
            Dim mObj As BARDetails
            For Each mObj In Me
                TotalAmount += mObj.Debit - mObj.Credit
            Next
        End Get
    End Property
End Class
