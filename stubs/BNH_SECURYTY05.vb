' Stand-in for the maker's BNH_SECURYTY05 library (the hotel system's users), which can't be
' had. Only the members that AccountReceivable calls are here.
Namespace BNH_SECURYTY05
    ''' <summary>
    ''' One user (ID, UserName), loaded through TableName & "_Load" like a catalog row.
    ''' </summary>
    Public Class BSNguoiDung
        Inherits BLData60.BLIndex
        Public Property UserName() As String
            Get
                Return Ten
            End Get
            Set(ByVal Value As String)
                Ten = Value
            End Set
        End Property
        Public Sub New()
            MyBase.New("DMUC_CHNguoiDung")
        End Sub
    End Class
End Namespace
