' Stand-in for the maker's BLData60 library (base data classes and the catalog index), which
' can't be had. Only the members that AccountReceivable calls are here.

Namespace BLData60
    Public Class BNHEnumData
        ' Lined up with ZENLETECEnumData: the collections copy and compare one as the other.
        ' The default (0) is SQL Server on both, so a list left at its default saves there.
        Public Enum BNHDatabeseIOMethod
            IO_SQLString = 0
            IO_Store_Procedures = 1
        End Enum
    End Class

    Public Class ZENLETECEnumData
        Public Enum ZENLETECDatabeseIOMethod
            SQLServer2000 = 0
            LocalAccess2000 = 1
        End Enum
    End Class

    ''' <summary>
    ''' What BNHBaseDataClass and ZENLETECBaseDataClass share; they differ in their DataIOMethod's
    ''' enum. Each data class overrides the methods it has: the base has nothing to load or store.
    ''' </summary>
    Public Class BaseDataClass(Of TIOMethod)
        Public Property DBWork() As SqlConnection
        Public Property ACCWork() As OleDbConnection
        Public Property DataIOMethod() As TIOMethod
        Public Property TableName() As String
        Public Property Title() As String
        Public Overridable Function Load() As Boolean
        End Function
        Public Overridable Function Load(ByRef IsAccess As Boolean) As Boolean
        End Function
        Public Overridable Function Save() As Boolean
        End Function
        Public Overridable Function Save(ByRef IsAccess As Boolean) As Boolean
        End Function
        Public Overridable Function Delete() As Boolean
        End Function
        Public Overridable Function Delete(ByRef IsAccess As Boolean) As Boolean
        End Function
    End Class

    Public Class BNHBaseDataClass
        Inherits BaseDataClass(Of BNHEnumData.BNHDatabeseIOMethod)
    End Class

    Public Class ZENLETECBaseDataClass
        Inherits BaseDataClass(Of ZENLETECEnumData.ZENLETECDatabeseIOMethod)
    End Class

    ''' <summary>
    ''' One row (ID, Ten) of a catalog table, loaded through TableName & "_Load".
    ''' </summary>
    Public Class BLIndex
        Inherits BNHBaseDataClass
        Public Property ID() As Integer
        Public Property Ten() As String = ""
        Public Sub New(ByVal Table As String)
            TableName = Table
        End Sub
        Public Overrides Function Load() As Boolean
            Return ReadRow(New SqlCommand(TableName & "_Load", DBWork))
        End Function
        Public Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
            Return ReadRow(New OleDbCommand(TableName & "_Load", ACCWork))
        End Function
        Private Function ReadRow(ByVal cm As Common.DbCommand) As Boolean
            cm.CommandType = CommandType.StoredProcedure
            Dim param As Common.DbParameter = cm.CreateParameter()
            param.ParameterName = "@mvarID"
            param.Value = ID
            cm.Parameters.Add(param)
            Using rd As Common.DbDataReader = cm.ExecuteReader
                If rd.Read Then
                    ID = rd.GetValue(0)
                    Ten = IIf(rd.IsDBNull(1), "", rd.GetValue(1))
                End If
            End Using
            Return True
        End Function
    End Class
End Namespace
