' Stand-in for the maker's ZENLETEC_SECURYTY05 library, which can't be had: the same user as
' BNH_SECURYTY05.BSNguoiDung under the maker's other namespace, so either can be logged as the
' one who acted.
Namespace ZENLETEC_SECURYTY05
    Public Class BSNguoiDung
        Inherits BNH_SECURYTY05.BSNguoiDung
    End Class
End Namespace
