' Stand-in for the maker's BNH_SECURYTY05 library (the hotel system's users), which can't be
' had. Only the members that AccountReceivable calls are here.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace BNH_SECURYTY05
    ''' <summary>
    ''' One user (ID, UserName), loaded through TableName & "_Load".
    ''' </summary>
    Public Class BSNguoiDung
        Inherits BLData60.BNHBaseDataClass
        Public Property ID() As Integer
        Public Property UserName() As String = ""
        Public Sub New()
            TableName = "DMUC_CHNguoiDung"
        End Sub
        Public Overrides Function Load() As Boolean
            Dim cm As New SqlCommand(TableName & "_Load", DBWork)
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.AddWithValue("@mvarID", ID)
            Using rd As SqlDataReader = cm.ExecuteReader
                If rd.Read Then
                    ID = rd.GetValue(0)
                    UserName = IIf(rd.IsDBNull(1), "", rd.GetValue(1))
                End If
            End Using
            Return True
        End Function
        Public Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
            Dim cm As New OleDbCommand(TableName & "_Load", ACCWork)
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.AddWithValue("@mvarID", ID)
            Using rd As OleDbDataReader = cm.ExecuteReader
                If rd.Read Then
                    ID = rd.GetValue(0)
                    UserName = IIf(rd.IsDBNull(1), "", rd.GetValue(1))
                End If
            End Using
            Return True
        End Function
    End Class
End Namespace
