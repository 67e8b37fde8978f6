<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The library shows its errors in a MessageBox: a timer on the test's thread closes each one and
''' keeps its caption in Shown.
''' </summary>
Public MustInherit Class DialogTest
    Implements IDisposable
    Protected Const Caption As String = "AR test"
    Protected ReadOnly Shown As New List(Of String)
    Private ReadOnly mTimer As New Timer With {.Interval = 50}

    Public Sub New()
        AddHandler mTimer.Tick, AddressOf CloseMessageBoxes
        mTimer.Start()
    End Sub

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" Then
                Shown.Add(box.Text)
                box.Close()
            End If
        Next
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class

''' <summary>
''' Base of the tests that run the library against the SQL Server stand-in (stubs/sqlserver.sh),
''' reached through the AR_CONNECTION setting.
''' </summary>
Public MustInherit Class DatabaseTest
    Inherits DialogTest
    Private Shared mUnique As Integer = Environment.TickCount And &HFFFFFF
    Protected ReadOnly Connection As New SqlConnection(Environment.GetEnvironmentVariable("AR_CONNECTION"))

    Public Sub New()
        Connection.Open()
    End Sub

    ''' <summary>A number no other test has used, for Parent and ParentMe keys.</summary>
    Protected Shared Function Unique() As Integer
        Return Threading.Interlocked.Increment(mUnique)
    End Function

    ''' <summary>Runs SQL of the test's own with its values as parameters; returns the first value.</summary>
    Protected Function Scalar(ByVal sql As String, ParamArray ByVal values As Object()) As Object
        Dim cmd As New SqlCommand(sql, Connection)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd.ExecuteScalar()
    End Function

    ''' <summary>The action-log entries (ActionID) written for one row of one table, oldest first.</summary>
    Protected Function Actions(ByVal objectID As Integer, ByVal tableID As Integer) As String
        Return Scalar("SELECT string_agg(ActionID::text, ',' ORDER BY ID) FROM DATA_CHTheoDoiHanhDong WHERE ObjectID = @p0 AND TableID = @p1", objectID, tableID)
    End Function

    ''' <summary>An unsaved account with every field set, on this test's connection.</summary>
    Protected Function NewAccount(ByVal name As String, Optional ByVal parent As Integer = 0) As BARAcountName
        Dim account As New BARAcountName
        account.DBWork = Connection
        account.Title = Caption
        account.AccountName = name
        account.AccountNumber = "N-" & name
        account.Parent = parent
        account.ParentMe = Unique()
        account.AccountType.ID = Scalar("INSERT INTO DMUC_CHPhanLoaiKhachHang (Ten) VALUES (@p0) RETURNING ID", "Agent")
        account.AccountCurrentcy.ID = Scalar("INSERT INTO DMUC_CHDonViTienTe (Ten) VALUES (@p0) RETURNING ID", "USD")
        account.NguoiDung.ID = Scalar("INSERT INTO DMUC_CHNguoiDung (UserName) VALUES (@p0) RETURNING ID", "cashier")
        account.CreditLimit = 5000
        account.Contact = "Ms Lan"
        account.ARAdress1 = "1 Le Loi"
        account.IncludeBactch = True
        account.LastRemiderSent = #3/4/2025 10:30:00 AM#
        account.Store = 1.25
        account.Store3 = 7
        account.VIPCode = "V1"
        account.Email = "ar@example.com"
        account.Balance = 12.5
        Return account
    End Function

    ''' <summary>An unsaved ledger line of an account.</summary>
    Protected Function NewLine(ByVal account As BARAcountName, ByVal day As Date, ByVal debit As Double, ByVal credit As Double) As BARDetails
        Dim line As New BARDetails
        line.DBWork = Connection
        line.Title = Caption
        line.AccountName = account
        line.NguoiDung = account.NguoiDung
        line.NgayThang = day
        line.Debit = debit
        line.Credit = credit
        line.GuestName = "Guest of " & account.AccountName
        Return line
    End Function

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Connection.Close()
    End Sub
End Class
