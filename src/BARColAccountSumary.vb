' Collects account summary entries in a SortedList and fills it from stored procedures on the
' inherited DBWork connection. Each Load method reads every row of one procedure into object
' arrays, closes the reader, turns each row into an entry with GetObject and stores it through the
' single-argument Add, keyed by the entry's Count. Key lookup, positional lookup, enumeration,
' combo filling and FindByID all walk the list in ascending key order. Errors are shown in a
' message box captioned with the inherited Title and then swallowed, so functions return False and
' Add or Remove leave the list as it was. Loads never clear earlier entries, so call RemoveAll
' first when only the new result is wanted.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports BLData60

''' <summary>
''' DBWork, ACCWork, TableName, DataIOMethod and Title are inherited from the base class; every
''' message box here uses Title as its caption.
''' </summary>
Public Class BARColAccountSumary
    Inherits ZENLETECBaseDataClass
    Implements System.Collections.IEnumerable
    ''' <summary>
    ''' SortedList orders entries by key and compares each new key with the keys already stored, so
    ''' all keys in one collection must be of a mutually comparable type; an Integer Count key next
    ''' to a String key makes the comparison throw and the add is refused.
    ''' </summary>
    Private mCol As New SortedList
    Private mvarIsSaveInput As Boolean
    Public Property IsSaveInput() As Boolean
        Get
            IsSaveInput = mvarIsSaveInput
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSaveInput = Value
        End Set
    End Property
    ''' <summary>
    ''' Keys the entry by its Count property, the same key Remove(mObj) uses; a duplicate or Nothing
    ''' key throws inside SortedList, which is caught here, so the entry is simply not stored.
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAccountSumary)
        Try
            mCol.Add(mObj.Count, mObj)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Keys the entry by ColCount, the key Remove(mObj, ColCount) takes. A ColCount already in
    ''' the list is refused.
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAccountSumary, ByRef ColCount As Integer)
        Try
            mCol.Add(ColCount, mObj)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores under any caller-chosen key; look it up with Item passing the key typed as Object and
    ''' remove it with Remove(Key).
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAccountSumary, ByRef Key As Object)
        Try
            mCol.Add(Key, mObj)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' KeyID only picks this overload and is not read; the entry is keyed by its ID, so two entries
    ''' with the same ID cannot both be stored, and Remove(mObj, True) is the matching removal.
    ''' </summary>
    Public Overloads Sub Add(ByRef mObj As BARAccountSumary, ByRef KeyID As Boolean)
        Try
            mCol.Add(mObj.ID, mObj)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads columns 0 through 12, so the row must have at least 13 values. Copies the collection's
    ''' ACCWork, TableName, DataIOMethod and Title onto the new entry.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BARAccountSumary, ByRef mRow As Object, ByRef IsAccess As Boolean) As Boolean
        Try
            mObj = New BARAccountSumary
            mObj.ACCWork = ACCWork
            mObj.TableName = TableName
            mObj.DataIOMethod = DataIOMethod
            mObj.Title = Title


            mObj.AccountName = IIf(Not IsDBNull(mRow(0)), mRow(0), "")
            mObj.Balance = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.Currency = IIf(Not IsDBNull(mRow(2)), mRow(2), "")
            mObj.ContactPerson = IIf(Not IsDBNull(mRow(3)), mRow(3), "")
            mObj.Address = IIf(Not IsDBNull(mRow(4)), mRow(4), "")
            mObj.Status = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
            mObj.Type = IIf(Not IsDBNull(mRow(6)), mRow(6), "")
            mObj.VIPCode = IIf(Not IsDBNull(mRow(7)), mRow(7), "")
            mObj.AccountNumber = IIf(Not IsDBNull(mRow(8)), mRow(8), "")
            mObj.ID = IIf(Not IsDBNull(mRow(9)), mRow(9), 0)
            mObj.Parent = IIf(Not IsDBNull(mRow(10)), mRow(10), 0)
            mObj.AccountType = IIf(Not IsDBNull(mRow(11)), mRow(11), 0)
            mObj.CreditLimit = IIf(Not IsDBNull(mRow(12)), mRow(12), 0)
            Return True
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Used by every Load method. The entry gets only DBWork from the collection, not Title or the
    ''' other settings the three-argument overload copies, and Count is not assigned. If a column
    ''' value cannot be converted to its property type the exception is caught and the function
    ''' returns False, its default, so the caller skips that row.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BARAccountSumary, ByRef mRow As Object) As Boolean
        'Load value of rs to Object mobj
        Try
            mObj = New BARAccountSumary
            mObj.DBWork = DBWork
            ' IIf evaluates both branches, which is harmless here because reading mRow(n) never
            ' throws; DBNull becomes "" for text columns and 0 for numeric ones.
            mObj.AccountName = IIf(Not IsDBNull(mRow(0)), mRow(0), "")
            mObj.Balance = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
            mObj.Currency = IIf(Not IsDBNull(mRow(2)), mRow(2), "")
            mObj.ContactPerson = IIf(Not IsDBNull(mRow(3)), mRow(3), "")
            mObj.Address = IIf(Not IsDBNull(mRow(4)), mRow(4), "")
            mObj.Status = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
            mObj.Type = IIf(Not IsDBNull(mRow(6)), mRow(6), "")
            mObj.VIPCode = IIf(Not IsDBNull(mRow(7)), mRow(7), "")
            mObj.AccountNumber = IIf(Not IsDBNull(mRow(8)), mRow(8), "")
            mObj.ID = IIf(Not IsDBNull(mRow(9)), mRow(9), 0)
            mObj.Parent = IIf(Not IsDBNull(mRow(10)), mRow(10), 0)
            mObj.AccountType = IIf(Not IsDBNull(mRow(11)), mRow(11), 0)
            mObj.CreditLimit = IIf(Not IsDBNull(mRow(12)), mRow(12), 0)
            Return True
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadByAccountID(ByRef nAccountID As Integer, _
            Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_ByAccountID"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarID", nAccountID)
            mCmd.CommandType = CommandType.StoredProcedure
            ' ExecuteReader needs DBWork to be open already; no connection is opened or closed
            ' here.
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ' A fresh array is made for every row because GetValues fills the array it is
                ' given; reusing one array would leave every ArrayList slot pointing at the last
                ' row read.
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            ' Rows are buffered so the total is known before the progress indicator is set; a
            ' forward-only reader cannot report its row count in advance.
            rs.Close()



            ' prg is late bound and needs only Maximum and Value members, for example a
            ' ProgressBar. With 3 rows Maximum becomes 3, Value climbs 1, 2, 3 during the loop,
            ' then is reset to 0.
            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                ' Rows for which GetObject fails are skipped, and a row whose Count key is already
                ' present is refused by Add with a message, yet progress still advances for both.
                If GetObject(mObj, obj) Then Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            ' rs is still Nothing when ExecuteReader itself failed, hence the check before
            ' closing.
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadLikeAccountName(ByRef sAccountName As String, _
                   ByRef dBalance As Double, _
                   Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_LikeAccountName"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarAccountName", sAccountName)
            mCmd.Parameters.AddWithValue("@mvarBalance", dBalance)
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadByAccountName(ByRef sAccountName As String, _
                  ByRef dBalance As Double, _
                  Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_ByAccountName"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarAccountName", sAccountName)
            mCmd.Parameters.AddWithValue("@mvarBalance", dBalance)
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadByAccountType(ByRef nAccountType As Integer, _
                  ByRef dBalance As Double, _
                  Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_ByAccountType"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarAccountType", nAccountType)
            mCmd.Parameters.AddWithValue("@mvarBalance", dBalance)
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadLikeAccountNumber(ByRef sAccountNumber As String, _
          ByRef dBalance As Double, _
          Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_LikeAccountNumber"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarAccountNumber", sAccountNumber)
            mCmd.Parameters.AddWithValue("@mvarBalance", dBalance)
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadByAccountNumber(ByRef sAccountNumber As String, _
         ByRef dBalance As Double, _
         Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_ByAccountNumber"
            mCmd.Connection = DBWork
            mCmd.Parameters.AddWithValue("@mvarAccountNumber", sAccountNumber)
            mCmd.Parameters.AddWithValue("@mvarBalance", dBalance)
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Calls the procedure with no parameters; otherwise the same read, buffer, convert and
    ''' progress steps as LoadByAccountID.
    ''' </summary>
    Public Function LoadAll(Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.CommandText = "AR_AccountSummary_All"
            mCmd.Connection = DBWork
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)
                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function LoadAll(ByVal dBalance As Double, Optional ByRef prg As Object = Nothing) As Boolean
        Dim mCmd As New SqlCommand
        Dim rs As SqlDataReader
        Dim obj As Object, mObj As BARAccountSumary
        Dim ArrRows As ArrayList, mrow() As Object
        Try
            mCmd.Parameters.AddWithValue("@mvarBalance", dBalance)
            mCmd.CommandText = "AR_AccountSummary_All"
            mCmd.Connection = DBWork
            mCmd.CommandType = CommandType.StoredProcedure
            rs = mCmd.ExecuteReader()

            ArrRows = New ArrayList
            Do While rs.Read()
                ReDim mrow(rs.FieldCount - 1)
                rs.GetValues(mrow)
                ArrRows.Add(mrow)
                mrow = Nothing
            Loop
            rs.Close()



            If Not prg Is Nothing Then
                prg.Maximum = ArrRows.Count
                prg.Value = 0
            End If

            For Each obj In ArrRows
                If GetObject(mObj, obj) Then Add(mObj)
                If Not prg Is Nothing Then
                    prg.Value = prg.Value + 1
                End If
                mObj = Nothing


            Next
            If Not prg Is Nothing Then
                prg.Value = 0
            End If
            Return True
        Catch Excep As System.Exception
            If Not rs Is Nothing Then rs.Close()
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Looks up by key. SortedList returns Nothing for a key that is absent, so a miss gives
    ''' Nothing without a message; a Nothing key throws and shows a plain message box.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As BARAccountSumary
        Get
            Try
                ' An Integer argument binds to the positional overload below, so an Integer key
                ' such as a Count must be passed typed as Object to reach this lookup.
                Item = mCol(vntIndexKey)
            Catch Excep As System.Exception
                MessageBox.Show(Excep.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Zero-based position in ascending key order, found by walking the list. With keys 5, 9 and
    ''' 12, Item(1) returns the entry stored under 9; a negative nPos or one at or beyond Count
    ''' returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nPos As Integer) As BARAccountSumary
        Get
            Dim mObj As BARAccountSumary
            Dim i As Integer
            Try
                For Each mObj In Me
                    If i = nPos Then
                        Item = mObj
                        Exit For
                    End If
                    i += 1
                Next
            Catch Excep As System.Exception
                MessageBox.Show(Excep.Message)
            End Try
        End Get
    End Property


    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Enumerates entries, not keys, in ascending key order; adding or removing during a For Each
    ''' over the collection makes SortedList throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.Values.GetEnumerator
    End Function

    ''' <summary>
    ''' Removes by the entry's current Count, matching the single-argument Add; if Count has changed
    ''' since the add, a different key is targeted. SortedList ignores a key that is absent, so
    ''' nothing happens and no message appears.
    ''' </summary>
    Public Sub Remove(ByRef mObj As BARAccountSumary)
        Try
            mCol.Remove(mObj.Count)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' KeyID only selects this overload; removes the key equal to mObj.ID, matching Add(mObj,
    ''' KeyID).
    ''' </summary>
    Public Sub Remove(ByRef mObj As BARAccountSumary, ByRef KeyID As Boolean)
        Try
            mCol.Remove(mObj.ID)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Only ColCount is used as the key; mObj is not read and serves to select the overload.
    ''' </summary>
    Public Sub Remove(ByRef mObj As BARAccountSumary, ByRef ColCount As Integer)
        Try
            mCol.Remove(ColCount)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of Add(mObj, Key); passing a BARAccountSumary instead binds to the Count-keyed
    ''' overload.
    ''' </summary>
    Public Sub Remove(ByRef Key As Object)
        Try
            mCol.Remove(Key)
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' TableName set here is what the Access GetObject copies onto each entry.
    ''' </summary>
    Public Sub New(ByVal Table As String)
        MyBase.New()
        TableName = Table
    End Sub

    ''' <summary>
    ''' Clears the combo and adds the entry objects themselves in key order, so the combo shows each
    ''' entry's ToString unless its DisplayMember says otherwise, and SelectedItem returns the
    ''' entry. Unlike the other handlers, the full exception text including the stack trace is
    ''' shown.
    ''' </summary>
    Public Overridable Function ShowToComboBox(ByRef cbShow As ComboBox) As Boolean
        Try
            Dim mObj As BARAccountSumary
            cbShow.Items.Clear()
            For Each mObj In mCol.Values
                cbShow.Items.Add(mObj)
                mObj = Nothing
            Next
            Return True
        Catch Excep As System.Exception
            MessageBox.Show(Excep.ToString, Title, _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Linear scan in key order returning the first entry with a matching ID, or Nothing when none
    ''' matches; it works however the entries were keyed, unlike Remove(mObj, True), which needs ID
    ''' keys.
    ''' </summary>
    Public Function FindByID(ByRef ID As Integer) As BARAccountSumary
        Dim mObj As BARAccountSumary
        Try
            For Each mObj In Me
                If mObj.ID = ID Then
                    FindByID = mObj
                    Exit Function
                End If
            Next
        Catch Excep As System.Exception
            MessageBox.Show(Excep.Message.ToString, Title, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Empties the list without messages; call it before a Load to avoid mixing old and new rows or
    ''' refused duplicate keys.
    ''' </summary>
    Public Sub RemoveAll()
        mCol.Clear()
    End Sub
End Class
