' Holds account-name records (BARAcountName) in memory, loads them from SQL Server or Access, and
' saves or deletes them in bulk. Each load method runs TableName plus a suffix as a stored
' procedure, buffers every row, closes the reader, then turns each row into an object through a
' GetObject overload and adds it under its Count key. GetObject copies this collection's
' connection, table name, IO method and title into each object and its four related objects, so
' those must be set before loading. Lookups, enumeration and combo-box filling all read the same
' SortedList, in key order.
Option Strict Off
Option Explicit On 
Imports System.Windows.Forms
Imports BLData60
Imports ZENLETEC_SECURYTY05
Public Class BARColAcountName
    Inherits ZENLETECBaseDataClass
    Implements System.Collections.IEnumerable
    ''' <summary>
    ''' Keyed store for every loaded object. SortedList keeps entries ordered by key and compares
    ''' keys with each other, so all keys in one collection must be of one comparable type, and a
    ''' duplicate key makes Add fail.
    ''' </summary>
    Private mCol As New SortedList
    Public Property IsSaveInput() As Boolean
    Public Property NguoiDung() As BSNguoiDung
    Public Property ReportFileName() As String
    ''' <summary>
    ''' When one of these table names is Nothing, GetObject leaves the related object's own
    ''' TableName as it is; otherwise it overrides it before Load.
    ''' </summary>
    Public Property TableNameAccountType() As String
    Public Property TableNameAccountCurrentcy() As String
    Public Property TableNameNguoiDung() As String
    Public Property TableNameNguoiDung2() As String
    ''' <summary>
    ''' Keys the entry by mObj.Count, the same key Remove(mObj) uses. Any failure, such as a
    ''' duplicate key, is shown in a message box and the object is left out; the caller gets no
    ''' error back.
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAcountName)
        Try
            mCol.Add(mObj.Count, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Overloads Sub Add(ByRef mObj As BARAcountName, ByRef ColCount As Integer)
        Try
            ' The key is ColCount, the key Remove(mObj, ColCount) takes. A ColCount already in
            ' the list is rejected as a duplicate.
            mCol.Add(ColCount, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Key goes to SortedList unchanged, so it must compare with the keys already present; a
    ''' Nothing key fails and is shown as an error.
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAcountName, ByRef Key As Object)
        Try
            mCol.Add(Key, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Keys the entry by mObj.ID; the Boolean's value is never read, it only picks this overload.
    ''' Pair it with Remove(mObj, KeyID).
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAcountName, ByRef KeyID As Boolean)
        Try
            mCol.Add(mObj.ID, mObj)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Access variant of the row mapping: it reads columns 0 to 29 only, so Email and Balance keep
    ''' whatever a new BARAcountName holds, and IsAccess is not read. Returns True only when every
    ''' step succeeded; after an exception it returns False, and mObj may hold a part-filled object.
    ''' </summary>
    Private Overloads Function GetObject(ByRef mObj As BARAcountName, ByRef mRow As Object, ByRef IsAccess As Boolean) As Boolean
        Try
            mObj = New BARAcountName
            mObj.ACCWork = ACCWork
            mObj.TableName = TableName
            mObj.DataIOMethod = DataIOMethod
            mObj.Title = Title

            ' IIf evaluates both branches before choosing, which is harmless here since reading
            ' mRow(n) has no side effect. With Option Strict Off the chosen value is converted
            ' implicitly to the property's type, so a value that cannot convert throws and fails
            ' the whole row; a DBNull in column 0 gives ID 0.
            mObj.ID = IIf(IsDBNull(mRow(0)), 0, mRow(0))
            mObj.Parent = IIf(IsDBNull(mRow(1)), 0, mRow(1))
            mObj.ParentMe = IIf(IsDBNull(mRow(2)), 0, mRow(2))
            mObj.AccountName = IIf(IsDBNull(mRow(3)), "", mRow(3))
            mObj.AccountNumber = IIf(IsDBNull(mRow(4)), "", mRow(4))
            mObj.AccountType.ID = IIf(IsDBNull(mRow(5)), 0, mRow(5))
            mObj.CreditLimit = IIf(IsDBNull(mRow(6)), 0, mRow(6))
            mObj.AccountCurrentcy.ID = IIf(IsDBNull(mRow(7)), 0, mRow(7))
            mObj.Contact = IIf(IsDBNull(mRow(8)), "", mRow(8))
            mObj.Phone = IIf(IsDBNull(mRow(9)), "", mRow(9))
            mObj.Fax = IIf(IsDBNull(mRow(10)), "", mRow(10))
            mObj.ARAdress1 = IIf(IsDBNull(mRow(11)), "", mRow(11))
            mObj.ARTax = IIf(IsDBNull(mRow(12)), "", mRow(12))
            mObj.IncludeBactch = IIf(IsDBNull(mRow(13)), 0, mRow(13))
            mObj.PermanentAccount = IIf(IsDBNull(mRow(14)), 0, mRow(14))
            mObj.LastRemiderSent = IIf(IsDBNull(mRow(15)), ZENLETEC_MIN_DATE, mRow(15))
            mObj.LastReminderText = IIf(IsDBNull(mRow(16)), "", mRow(16))
            mObj.NguoiDung.ID = IIf(IsDBNull(mRow(17)), 0, mRow(17))
            mObj.CapDo = IIf(IsDBNull(mRow(18)), 0, mRow(18))
            mObj.TGTN = IIf(IsDBNull(mRow(19)), ZENLETEC_MIN_DATE, mRow(19))
            mObj.Status = IIf(IsDBNull(mRow(20)), 0, mRow(20))
            mObj.FlagType = IIf(IsDBNull(mRow(21)), 0, mRow(21))
            mObj.NguoiDung2.ID = IIf(IsDBNull(mRow(22)), 0, mRow(22))
            mObj.TGTN2 = IIf(IsDBNull(mRow(23)), ZENLETEC_MIN_DATE, mRow(23))
            mObj.Code = IIf(IsDBNull(mRow(24)), "", mRow(24))
            mObj.Code1 = IIf(IsDBNull(mRow(25)), "", mRow(25))
            mObj.Store = IIf(IsDBNull(mRow(26)), 0, mRow(26))
            mObj.Store2 = IIf(IsDBNull(mRow(27)), 0, mRow(27))
            mObj.Store3 = IIf(IsDBNull(mRow(28)), 0, mRow(28))
            mObj.VIPCode = IIf(IsDBNull(mRow(29)), "", mRow(29))


            mObj.AccountType.ACCWork = ACCWork
            mObj.AccountType.DataIOMethod = DataIOMethod
            If TableNameAccountType IsNot Nothing Then mObj.AccountType.TableName = TableNameAccountType
            ' Unlike the SQL Server mapping, each related object here is loaded with Load(True)
            ' even when its ID is 0.
            mObj.AccountType.Load(True)

            mObj.AccountCurrentcy.ACCWork = ACCWork
            mObj.AccountCurrentcy.DataIOMethod = DataIOMethod
            If TableNameAccountCurrentcy IsNot Nothing Then mObj.AccountCurrentcy.TableName = TableNameAccountCurrentcy
            mObj.AccountCurrentcy.Load(True)

            mObj.NguoiDung.ACCWork = ACCWork
            mObj.NguoiDung.DataIOMethod = DataIOMethod
            If TableNameNguoiDung IsNot Nothing Then mObj.NguoiDung.TableName = TableNameNguoiDung
            mObj.NguoiDung.Load(True)

            mObj.NguoiDung2.ACCWork = ACCWork
            mObj.NguoiDung2.DataIOMethod = DataIOMethod
            If TableNameNguoiDung2 IsNot Nothing Then mObj.NguoiDung2.TableName = TableNameNguoiDung2
            mObj.NguoiDung2.Load(True)

            GetObject = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' The SQL Server row must hold at least 32 columns in this order (0 to 31, ending with Email
    ''' and Balance). A shorter row fails at the first missing index. DBNull becomes 0, "" or 1/1/1900.
    ''' </summary>
    Private Overloads Function GetObject(ByRef mObj As BARAcountName, ByRef mRow As Object) As Boolean
        Try
            mObj = New BARAcountName
            mObj.DBWork = DBWork
            mObj.TableName = TableName
            mObj.DataIOMethod = DataIOMethod
            mObj.Title = Title

            mObj.ID = IIf(IsDBNull(mRow(0)), 0, mRow(0))
            mObj.Parent = IIf(IsDBNull(mRow(1)), 0, mRow(1))
            mObj.ParentMe = IIf(IsDBNull(mRow(2)), 0, mRow(2))
            mObj.AccountName = IIf(IsDBNull(mRow(3)), "", mRow(3))
            mObj.AccountNumber = IIf(IsDBNull(mRow(4)), "", mRow(4))
            mObj.AccountType.ID = IIf(IsDBNull(mRow(5)), 0, mRow(5))
            mObj.CreditLimit = IIf(IsDBNull(mRow(6)), 0, mRow(6))
            mObj.AccountCurrentcy.ID = IIf(IsDBNull(mRow(7)), 0, mRow(7))
            mObj.Contact = IIf(IsDBNull(mRow(8)), "", mRow(8))
            mObj.Phone = IIf(IsDBNull(mRow(9)), "", mRow(9))
            mObj.Fax = IIf(IsDBNull(mRow(10)), "", mRow(10))
            mObj.ARAdress1 = IIf(IsDBNull(mRow(11)), "", mRow(11))
            mObj.ARTax = IIf(IsDBNull(mRow(12)), "", mRow(12))
            mObj.IncludeBactch = IIf(IsDBNull(mRow(13)), 0, mRow(13))
            mObj.PermanentAccount = IIf(IsDBNull(mRow(14)), 0, mRow(14))
            mObj.LastRemiderSent = IIf(IsDBNull(mRow(15)), ZENLETEC_MIN_DATE, mRow(15))
            mObj.LastReminderText = IIf(IsDBNull(mRow(16)), "", mRow(16))
            mObj.NguoiDung.ID = IIf(IsDBNull(mRow(17)), 0, mRow(17))
            mObj.CapDo = IIf(IsDBNull(mRow(18)), 0, mRow(18))
            mObj.TGTN = IIf(IsDBNull(mRow(19)), ZENLETEC_MIN_DATE, mRow(19))
            mObj.Status = IIf(IsDBNull(mRow(20)), 0, mRow(20))
            mObj.FlagType = IIf(IsDBNull(mRow(21)), 0, mRow(21))
            mObj.NguoiDung2.ID = IIf(IsDBNull(mRow(22)), 0, mRow(22))
            mObj.TGTN2 = IIf(IsDBNull(mRow(23)), ZENLETEC_MIN_DATE, mRow(23))
            mObj.Code = IIf(IsDBNull(mRow(24)), "", mRow(24))
            mObj.Code1 = IIf(IsDBNull(mRow(25)), "", mRow(25))
            mObj.Store = IIf(IsDBNull(mRow(26)), 0, mRow(26))
            mObj.Store2 = IIf(IsDBNull(mRow(27)), 0, mRow(27))
            mObj.Store3 = IIf(IsDBNull(mRow(28)), 0, mRow(28))
            mObj.VIPCode = IIf(IsDBNull(mRow(29)), "", mRow(29))
            mObj.Email = IIf(IsDBNull(mRow(30)), "", mRow(30))
            mObj.Balance = IIf(IsDBNull(mRow(31)), 0, mRow(31))


            ' Each related object gets the same connection and IO method before Load. A related ID
            ' of 0 or less, which includes a DBNull column, skips Load, so that object keeps only
            ' its ID.
            mObj.AccountType.DBWork = DBWork
            mObj.AccountType.DataIOMethod = DataIOMethod
            If TableNameAccountType IsNot Nothing Then mObj.AccountType.TableName = TableNameAccountType
            If mObj.AccountType.ID > 0 Then mObj.AccountType.Load()

            mObj.AccountCurrentcy.DBWork = DBWork
            mObj.AccountCurrentcy.DataIOMethod = DataIOMethod
            If TableNameAccountCurrentcy IsNot Nothing Then mObj.AccountCurrentcy.TableName = TableNameAccountCurrentcy
            If mObj.AccountCurrentcy.ID > 0 Then mObj.AccountCurrentcy.Load()

            mObj.NguoiDung.DBWork = DBWork
            mObj.NguoiDung.DataIOMethod = DataIOMethod
            If TableNameNguoiDung IsNot Nothing Then mObj.NguoiDung.TableName = TableNameNguoiDung
            If mObj.NguoiDung.ID > 0 Then mObj.NguoiDung.Load()

            mObj.NguoiDung2.DBWork = DBWork
            mObj.NguoiDung2.DataIOMethod = DataIOMethod
            If TableNameNguoiDung2 IsNot Nothing Then mObj.NguoiDung2.TableName = TableNameNguoiDung2
            If mObj.NguoiDung2.ID > 0 Then mObj.NguoiDung2.Load()

            GetObject = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' prg is late-bound: any object with settable Maximum and Value works, such as a ProgressBar.
    ''' With 5 rows, Maximum becomes 5, Value counts from 0 to 5, then is reset to 0. Existing
    ''' entries are not cleared, so loading twice adds the rows again, subject to key clashes.
    ''' </summary>
    Public Overloads Function LoadAll(Optional ByRef prg As Object = Nothing) As Boolean
        Dim Reader As SqlClient.SqlDataReader
        Dim mCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim obj As BARAcountName
        Dim Row As Object
        Try
            ' Runs the stored procedure named TableName & "_Load_All"; DBWork must already be an
            ' open connection for ExecuteReader to succeed.
            mCmd.CommandText = TableName & "_Load_All"
            mCmd.Connection = DBWork
            mCmd.CommandType = CommandType.StoredProcedure
            Reader = mCmd.ExecuteReader
            ' All rows are copied out and the reader closed before any GetObject call, so no
            ' reader is open on the connection while the related objects, which are given the same
            ' DBWork, run Load; a SqlConnection without MARS allows one open reader at a time.
            Dim ArrRows As New ArrayList
            Do While Reader.Read
                ' A new array per row is needed because ArrRows stores the reference; reusing one
                ' array would leave every entry pointing at the last row's values.
                Dim vals(Reader.FieldCount - 1) As Object
                Reader.GetValues(vals)
                ArrRows.Add(vals)
                vals = Nothing
            Loop
            Reader.Close()
            If prg IsNot Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If
            For Each Row In ArrRows
                ' A row that GetObject cannot read is shown as an error and not added.
                If GetObject(obj, Row) Then Add(obj)
                If prg IsNot Nothing Then prg.Value += 1
                obj = Nothing
            Next
            If prg IsNot Nothing Then prg.Value = 0
            LoadAll = True
        Catch ex As Exception
            ' Reader is still Nothing if ExecuteReader itself failed, hence the check. The method
            ' returns False after the message.
            If Reader IsNot Nothing Then Reader.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Access counterpart of LoadAll: same stored-procedure name but on ACCWork, rows mapped by the
    ''' Access GetObject, and no progress reporting. The IsAccess value is not read; it only selects
    ''' the overload.
    ''' </summary>
    Public Overloads Function LoadAll(ByRef IsAccess As Boolean) As Boolean
        Dim Reader As OleDb.OleDbDataReader
        Dim mCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim obj As BARAcountName
        Dim Row As Object
        Try
            mCmd.CommandText = TableName & "_Load_All"
            mCmd.Connection = ACCWork
            mCmd.CommandType = CommandType.StoredProcedure
            Reader = mCmd.ExecuteReader
            Dim ArrRows As New ArrayList
            Do While Reader.Read
                Dim vals(Reader.FieldCount - 1) As Object
                Reader.GetValues(vals)
                ArrRows.Add(vals)
                vals = Nothing
            Loop
            Reader.Close()
            For Each Row In ArrRows
                If GetObject(obj, Row, True) Then Add(obj)
                obj = Nothing
            Next
            LoadAll = True
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Filters the loaded entries in memory, not in the database. Accounts whose Parent column was
    ''' DBNull have Parent 0, so ParentID 0 returns them together with any stored as 0. The result
    ''' is a new collection built with the default constructor, so it has the default table name and
    ''' none of this collection's connection settings; children are keyed by Count, so two with
    ''' equal Count leave one out with an error message.
    ''' </summary>
    Public Function FindAllChildrent(ByRef ParentID As Integer) As BARColAcountName
        Try
            FindAllChildrent = New BARColAcountName
            Dim objAccountName As BARAcountName
            For Each objAccountName In mCol.Values
                If objAccountName.Parent = ParentID Then
                    FindAllChildrent.Add(objAccountName)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Overloads Function LoadByParent(ByRef Parent As Integer, Optional ByRef prg As Object = Nothing) As Boolean
        Dim Reader As SqlClient.SqlDataReader
        Dim mCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim obj As BARAcountName
        Dim Row As Object
        Try
            mCmd.CommandText = TableName & "_Load_ByParent"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarParent", Parent)
            mCmd.CommandType = CommandType.StoredProcedure
            Reader = mCmd.ExecuteReader
            Dim ArrRows As New ArrayList
            Do While Reader.Read
                Dim vals(Reader.FieldCount - 1) As Object
                Reader.GetValues(vals)
                ArrRows.Add(vals)
                vals = Nothing
            Loop
            Reader.Close()
            If prg IsNot Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If
            For Each Row In ArrRows
                If GetObject(obj, Row) Then Add(obj)
                If prg IsNot Nothing Then prg.Value += 1
                obj = Nothing
            Next
            If prg IsNot Nothing Then prg.Value = 0
            LoadByParent = True
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Access counterpart of LoadByParent, without progress reporting; the IsAccess value only
    ''' selects the overload.
    ''' </summary>
    Public Overloads Function LoadByParent(ByRef Parent As Integer, ByRef IsAccess As Boolean) As Boolean
        Dim Reader As OleDb.OleDbDataReader
        Dim mCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim obj As BARAcountName
        Dim Row As Object
        Try
            mCmd.CommandText = TableName & "_Load_ByParent"
            mCmd.Connection = ACCWork
            ' OleDb binds parameters by position, not by name, so this single parameter fills the
            ' first parameter of the stored query.
            mCmd.Parameters.AddWithValue("@mvarParent", Parent)
            mCmd.CommandType = CommandType.StoredProcedure
            Reader = mCmd.ExecuteReader
            Dim ArrRows As New ArrayList
            Do While Reader.Read
                Dim vals(Reader.FieldCount - 1) As Object
                Reader.GetValues(vals)
                ArrRows.Add(vals)
                vals = Nothing
            Loop
            Reader.Close()
            For Each Row In ArrRows
                If GetObject(obj, Row, True) Then Add(obj)
                obj = Nothing
            Next
            LoadByParent = True
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Deletes every entry in the database, choosing per object: Access objects call Delete(True),
    ''' SQL Server objects Delete(). An object with any other DataIOMethod is not deleted but is
    ''' still dropped from memory by RemoveAll. If one delete throws, the loop stops, RemoveAll is
    ''' skipped and the method returns False, leaving already-deleted objects in the collection.
    ''' </summary>
    Public Overloads Overrides Function Delete() As Boolean
        Dim objAccountName As BARAcountName
        Try
            Dim i As IDictionaryEnumerator = mCol.GetEnumerator
            Do While i.MoveNext
                objAccountName = i.Value
                If objAccountName.DataIOMethod = ZENLETECEnumData.ZENLETECDatabeseIOMethod.LocalAccess2000 Then
                    objAccountName.Delete(True)
                ElseIf objAccountName.DataIOMethod = ZENLETECEnumData.ZENLETECDatabeseIOMethod.SQLServer2000 Then
                    objAccountName.Delete()
                End If
            Loop
            RemoveAll()
            Delete = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same per-object dispatch as Delete(); objects with any other DataIOMethod are skipped. The
    ''' first exception stops the loop, so later entries stay unsaved and the method returns False.
    ''' </summary>
    Public Overloads Overrides Function Save() As Boolean
        Dim obj As BARAcountName
        Try
            Dim i As IDictionaryEnumerator = mCol.GetEnumerator
            Do While i.MoveNext
                obj = i.Value
                If obj.DataIOMethod = ZENLETECEnumData.ZENLETECDatabeseIOMethod.LocalAccess2000 Then
                    obj.Save(True)
                ElseIf obj.DataIOMethod = ZENLETECEnumData.ZENLETECDatabeseIOMethod.SQLServer2000 Then
                    obj.Save()
                End If
            Loop
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Key lookup. SortedList returns Nothing for a key that is not present rather than throwing; a
    ''' Nothing key, or one whose type cannot be compared with the stored keys, throws and is shown
    ''' without a title.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As BARAcountName
        Get
            Try
                Item = mCol.Item(vntIndexKey)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Positional lookup in key order, counting from 0, by walking the enumeration, so cost grows
    ''' with Count. With keys 10, 20 and 30, Item(1) returns the object under key 20; a position
    ''' below 0 or at least Count returns Nothing. Because an Integer argument picks this overload,
    ''' looking up an Integer key needs it passed as Object.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nPos As Integer) As BARAcountName
        Get
            Dim Pos As Integer
            Dim Obj As BARAcountName
            Try
                For Each Obj In Me
                    If Pos = nPos Then
                        Item = Obj
                        Exit For
                    End If
                    Pos += 1
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property
    ''' <summary>
    ''' Enumerates the stored objects, not key-value pairs, in ascending key order; every For Each
    ''' over this collection relies on it. Adding or removing entries during the enumeration makes
    ''' the enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.Values.GetEnumerator
    End Function
    ''' <summary>
    ''' Removes by mObj.Count, matching Add(mObj). SortedList.Remove ignores a key that is not
    ''' present, so removing an object that was added under another key silently does nothing.
    ''' </summary>
    Public Overloads Sub Remove(ByRef mObj As BARAcountName)
        Try
            mCol.Remove(mObj.Count)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Matches Add(mObj, KeyID): removes by ID, and the Boolean is not read.
    ''' </summary>
    Public Overloads Sub Remove(ByRef mObj As BARAcountName, ByRef KeyID As Boolean)
        Try
            mCol.Remove(mObj.ID)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Only ColCount is used; mObj is not read.
    ''' </summary>
    Public Overloads Sub Remove(ByRef mObj As BARAcountName, ByRef ColCount As Integer)
        Try
            mCol.Remove(ColCount)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' A BARAcountName argument binds to Remove(mObj) above rather than here, so passing an object
    ''' removes by its Count, not by the object as key.
    ''' </summary>
    Public Overloads Sub Remove(ByRef Key As Object)
        Try
            mCol.Remove(Key)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub New()
        MyBase.New()
        TableName = TABLE_AR_AccountName
    End Sub
    ''' <summary>
    ''' TableName ends as Table; the default assigned just before it is overwritten.
    ''' </summary>
    Public Sub New(ByVal Table As String)
        MyBase.New()
        TableName = TABLE_AR_AccountName
        TableName = Table
    End Sub
    ''' <summary>
    ''' The combo box holds the objects themselves in key order, so its text comes from the combo's
    ''' DisplayMember or each object's ToString, and SelectedItem gives back a BARAcountName.
    ''' Existing items are cleared first.
    ''' </summary>
    Public Overridable Function ShowToComboBox(ByRef cbShow As ComboBox) As Boolean
        Dim obj As BARAcountName
        Try
            cbShow.Items.Clear()
            For Each obj In mCol.Values
                cbShow.Items.Add(obj)
                obj = Nothing
            Next
            ShowToComboBox = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Linear search in key order that works whatever key the entries were added under; returns the
    ''' first match, or Nothing when no entry has this ID.
    ''' </summary>
    Public Function FindByID(ByRef ID As Integer) As BARAcountName
        Try
            For Each objAccountName As BARAcountName In Me
                If objAccountName.ID = ID Then
                    FindByID = objAccountName
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Empties only the in-memory list; database rows are untouched.
    ''' </summary>
    Public Sub RemoveAll()
        mCol.Clear()
    End Sub
    ''' <summary>
    ''' Unlike Save(), every object gets the same IsAccess flag whatever its own DataIOMethod. The
    ''' first exception stops the loop and shows the full exception text.
    ''' </summary>
    Public Overloads Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Try
            For Each obj As BARAcountName In Me
                obj.Save(IsAccess)
            Next
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Passes the same IsAccess to every object, then empties the collection; an exception skips
    ''' RemoveAll and leaves all entries, deleted or not, in memory.
    ''' </summary>
    Public Overloads Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Try
            For Each objAccountName As BARAcountName In Me
                objAccountName.Delete(IsAccess)
            Next
            RemoveAll()
            Delete = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
End Class
