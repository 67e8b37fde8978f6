' Stand-in for SQL Server: reads the fields of one TDS request message (RPC parameters by their
' TYPE_INFO, as System.Data.SqlClient sends them).
Public Class TdsReader
    Private Shared ReadOnly BaseDate As New Date(1900, 1, 1)
    Private ReadOnly mData As Byte()
    Private mPos As Integer

    Public Sub New(ByVal data As Byte())
        mData = data
    End Sub

    Public ReadOnly Property AtEnd() As Boolean
        Get
            Return mPos >= mData.Length
        End Get
    End Property

    Public Function ReadByte() As Byte
        mPos += 1
        Return mData(mPos - 1)
    End Function

    Public Function ReadUInt16() As Integer
        mPos += 2
        Return BitConverter.ToUInt16(mData, mPos - 2)
    End Function

    Public Function ReadInt32() As Integer
        mPos += 4
        Return BitConverter.ToInt32(mData, mPos - 4)
    End Function

    Public Function ReadBytes(ByVal count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Array.Copy(mData, mPos, result, 0, count)
        mPos += count
        Return result
    End Function

    Public Sub SkipAllHeaders()
        mPos += BitConverter.ToInt32(mData, mPos)
    End Sub

    ' A procedure sent by its number (0xFFFF, then the number) gives Nothing.
    Public Function ReadUsVarChar() As String
        Dim length As Integer = ReadUInt16()
        If length = &HFFFF Then
            ReadUInt16()
            Return Nothing
        End If
        Return Encoding.Unicode.GetString(ReadBytes(length * 2))
    End Function

    Public Function ReadBVarChar() As String
        Return Encoding.Unicode.GetString(ReadBytes(ReadByte() * 2))
    End Function

    Public Function ReadRestAsUnicode() As String
        Return Encoding.Unicode.GetString(ReadBytes(mData.Length - mPos))
    End Function

    ' TYPE_INFO then the value; a NULL gives DBNull.Value.
    Public Function ReadTypedValue() As Object
        Dim type As Byte = ReadByte()
        Select Case type
            Case &H26, &H6D, &H68, &H6F
                ReadByte()
                Dim length As Integer = ReadByte()
                If length = 0 Then Return DBNull.Value
                Dim value As Byte() = ReadBytes(length)
                Select Case type
                    Case &H26 : Return BitConverter.ToInt32(value, 0)
                    Case &H6D : Return BitConverter.ToDouble(value, 0)
                    Case &H68 : Return value(0) <> 0
                    Case Else : Return BaseDate.AddDays(BitConverter.ToInt32(value, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(value, 4) / 0.3))
                End Select
            Case &HE7
                Dim maxLength As Integer = ReadUInt16()
                ReadBytes(5)
                Dim text As Byte()
                If maxLength = &HFFFF Then
                    If BitConverter.ToInt64(mData, mPos) = -1 Then
                        mPos += 8
                        Return DBNull.Value
                    End If
                    mPos += 8
                    Dim chunks As New MemoryStream
                    Do
                        Dim chunk As Integer = ReadInt32()
                        If chunk = 0 Then Exit Do
                        chunks.Write(ReadBytes(chunk), 0, chunk)
                    Loop
                    text = chunks.ToArray()
                Else
                    Dim length As Integer = ReadUInt16()
                    If length = &HFFFF Then Return DBNull.Value
                    text = ReadBytes(length)
                End If
                Return Encoding.Unicode.GetString(text)
        End Select
        ' Only intn, floatn, bitn, datetimen and nvarchar parameters are read here. Any other
        ' type, such as decimal or varbinary, ends in NotSupportedException, where SQL Server
        ' accepts it.
        Throw New NotSupportedException("TDS type 0x" & type.ToString("X2") & " is not supported")
    End Function
End Class
