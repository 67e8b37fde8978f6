' Stand-in for the maker's BSHotelSercurity library (action log and server date), which can't be
' had. Only the members that AccountReceivable calls are here.

Namespace BSHotelSercurity
    Public Enum CodeOfActionLogging
        Insert = 1
        Delete = 2
        Update = 4
    End Enum

    Public Enum CodeOfTableLogging
        DATA_AR_Details = 102
    End Enum

    ''' <summary>
    ''' One action-log row: who (Parent) did what (ActionID) to which row (ObjectID) of which
    ''' table (TableID), and when. Save lets a database error through to its caller.
    ''' </summary>
    Public Class BSTheoDoiHanhDong
        Inherits BLData60.BNHBaseDataClass
        Public Property Parent() As BNH_SECURYTY05.BSNguoiDung
        Public Property ObjectID() As Integer
        Public Property ActionID() As Integer
        Public Property TableID() As Integer
        Public Property NgayThang() As Date = #1/1/1900#
        Public Sub New()
            TableName = "DATA_CHTheoDoiHanhDong"
        End Sub
        Public Overrides Function Save() As Boolean
            Dim cm As New SqlCommand(TableName & "_Insert", DBWork)
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.AddWithValue("@mvarNguoiDung", Parent.ID)
            cm.Parameters.AddWithValue("@mvarObjectID", ObjectID)
            cm.Parameters.AddWithValue("@mvarActionID", ActionID)
            cm.Parameters.AddWithValue("@mvarTableID", TableID)
            cm.Parameters.AddWithValue("@mvarNgayThang", NgayThang)
            cm.ExecuteNonQuery()
            Return True
        End Function
    End Class

    Public Class BSHSubFunctions
        ''' <summary>
        ''' Sets d to the database server's current date and time. When the server can't be
        ''' asked, d keeps its value: callers stamp with it outside their error handlers.
        ''' </summary>
        Public Shared Sub GetServeDate(ByRef d As Date, ByRef DBW As SqlConnection)
            Try
                d = New SqlCommand("SELECT GETDATE()", DBW).ExecuteScalar
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
