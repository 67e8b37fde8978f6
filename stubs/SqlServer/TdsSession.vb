' Stand-in for SQL Server: one client connection. Reads TDS messages, hands the work to PostgreSQL
' and writes the answers as TDS tokens.

Public Class TdsSession
    Private Const PacketSize As Integer = 4096
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly BaseDate As New Date(1900, 1, 1)
    Private ReadOnly mClient As TcpClient
    Private ReadOnly mStream As NetworkStream
    Private ReadOnly mPgConnectionString As String
    Private mPg As NpgsqlConnection
    Private mOut As New MemoryStream
    Private mTransaction As Long
    Private mLastTransaction As Long

    Public Sub New(ByVal client As TcpClient, ByVal pgConnectionString As String)
        mClient = client
        mStream = client.GetStream()
        mPgConnectionString = pgConnectionString
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim message As Byte() = ReadMessage(type)
                If message Is Nothing Then Exit Do
                mOut = New MemoryStream
                Select Case type
                    Case &H12 : WritePrelogin()
                    Case &H10 : Login()
                    Case &H3 : RunProcedure(New TdsReader(message))
                    Case &H1 : RunBatch(New TdsReader(message))
                    Case &HE : RunTransactionRequest(New TdsReader(message))
                    ' An attention (cancel) message also lands here and gets a plain DONE without
                    ' the attention bit. SQL Server acknowledges a cancel with DONE status 0x20.
                    Case Else : WriteDone(&HFD, 0, 0, 0)
                End Select
                Send(mOut.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If mPg IsNot Nothing Then mPg.Dispose()
            mClient.Close()
        End Try
    End Sub

    ' Returns the payload of the next whole message, or Nothing when the client has gone.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadExactly(body) Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And &H1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal buffer As Byte()) As Boolean
        Dim done As Integer
        While done < buffer.Length
            Dim n As Integer = mStream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    Private Sub Send(ByVal payload As Byte())
        Dim offset As Integer
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + size >= payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = &H4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(5) = 51
            packet(6) = packetId
            Array.Copy(payload, offset, packet, 8, size)
            mStream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ' VERSION and ENCRYPTION = not supported, so the client speaks in the clear.
    Private Sub WritePrelogin()
        WriteBytes(&H0, &H0, &HB, &H0, &H6, &H1, &H0, &H11, &H0, &H1, &HFF, &HC, &H0, &H7, &HD0, &H0, &H0, &H2)
    End Sub

    ' Any login is accepted: the session opens its own PostgreSQL connection.
    Private Sub Login()
        mPg = New NpgsqlConnection(mPgConnectionString)
        mPg.Open()
        WriteBytes(&HE3, &H8, &H0, &H7, &H5)
        WriteBytes(Collation)
        WriteBytes(&H0)
        Dim server As String = "Microsoft SQL Server"
        WriteByte(&HAD)
        WriteUInt16(10 + server.Length * 2)
        WriteBytes(&H1, &H74, &H0, &H0, &H4)
        WriteBVarChar(server)
        WriteBytes(&HC, &H0, &H7, &HD0)
        WriteByte(&HE3)
        WriteUInt16(19)
        WriteByte(&H4)
        WriteBVarChar(PacketSize.ToString())
        WriteBVarChar(PacketSize.ToString())
        WriteDone(&HFD, 0, 0, 0)
    End Sub

    ' Name(@a, @b, ...) runs as SELECT * FROM name(a => $1, b => $2, ...). OUTPUT parameters are the
    ' function's INOUT parameters: they come back as RETURNVALUE tokens from the result row.
    ' sp_executesql comes by its number instead of a name: @stmt, @params, then the values.
    Private Sub RunProcedure(ByVal r As TdsReader)
        r.SkipAllHeaders()
        Dim name As String = r.ReadUsVarChar()
        r.ReadUInt16()
        Dim names As New List(Of String)
        Dim outputs As New List(Of String)
        Dim values As New List(Of Object)
        While Not r.AtEnd
            names.Add(r.ReadBVarChar())
            If (r.ReadByte() And &H1) <> 0 Then outputs.Add(names(names.Count - 1))
            values.Add(r.ReadTypedValue())
        End While
        Using cmd As New NpgsqlCommand()
            If name Is Nothing Then
                For i As Integer = 2 To values.Count - 1
                    cmd.Parameters.Add(New NpgsqlParameter With {.Value = values(i)})
                Next
                cmd.CommandText = Regex.Replace(CStr(values(0)), "@\w+",
                    Function(m) "$" & (names.FindIndex(2, Function(n) String.Equals(n, m.Value, StringComparison.OrdinalIgnoreCase)) - 1))
            Else
                Dim args As New List(Of String)
                For i As Integer = 0 To values.Count - 1
                    Dim argName As String = QuoteName(names(i).TrimStart("@"c))
                    If values(i) Is DBNull.Value Then
                        args.Add(argName & " => NULL")
                    Else
                        cmd.Parameters.Add(New NpgsqlParameter With {.Value = values(i)})
                        args.Add(argName & " => $" & cmd.Parameters.Count)
                    End If
                Next
                cmd.CommandText = "SELECT * FROM " & QuoteName(name) & "(" & String.Join(", ", args) & ")"
            End If
            cmd.Connection = mPg
            Try
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    If outputs.Count > 0 Then
                        WriteReturnValues(reader, outputs)
                    ElseIf reader.FieldCount > 0 AndAlso Not (reader.FieldCount = 1 AndAlso reader.GetDataTypeName(0) = "void") Then
                        WriteResultSet(reader, &HFF, &H11)
                    End If
                End Using
                ' The return status is always 0 and DONEPROC carries no row count. SQL Server
                ' sends the procedure's RETURN value and rows affected, so here a ReturnValue
                ' parameter reads 0 and ExecuteNonQuery gives -1.
                WriteBytes(&H79, 0, 0, 0, 0)
                WriteDone(&HFE, 0, &HE0, 0)
            Catch ex As Exception
                WriteError(ex, &HFE)
            End Try
        End Using
    End Sub

    Private Sub RunBatch(ByVal r As TdsReader)
        r.SkipAllHeaders()
        Using cmd As New NpgsqlCommand(r.ReadRestAsUnicode(), mPg)
            Try
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    If reader.FieldCount > 0 Then
                        ' Only the reader's current result set is sent, where SQL Server sends one
                        ' per statement of the batch.
                        WriteResultSet(reader, &HFD, &H10)
                    Else
                        ' The DONE carries no row count, so ExecuteNonQuery gives -1 where SQL
                        ' Server would report the rows affected.
                        WriteDone(&HFD, 0, 0, 0)
                    End If
                End Using
            Catch ex As Exception
                WriteError(ex, &HFD)
            End Try
        End Using
    End Sub

    ' 5 begin, 7 commit, 8 rollback; the ENVCHANGE answers keep the client's transaction state.
    Private Sub RunTransactionRequest(ByVal r As TdsReader)
        r.SkipAllHeaders()
        Dim request As Integer = r.ReadUInt16()
        Dim statement As String = Nothing
        Select Case request
            ' The isolation level sent with a begin request is not read; BEGIN runs at
            ' PostgreSQL's default instead of the level the client asked for.
            Case 5 : statement = "BEGIN"
            Case 7 : statement = "COMMIT"
            Case 8 : statement = "ROLLBACK"
        End Select
        Try
            If statement IsNot Nothing Then
                Using cmd As New NpgsqlCommand(statement, mPg)
                    cmd.ExecuteNonQuery()
                End Using
            End If
            If request = 5 Then
                mLastTransaction += 1
                mTransaction = mLastTransaction
                WriteBytes(&HE3, &HB, &H0, &H8, &H8)
                WriteBytes(BitConverter.GetBytes(mTransaction))
                WriteByte(&H0)
            ElseIf request = 7 OrElse request = 8 Then
                WriteBytes(&HE3, &HB, &H0, If(request = 7, CByte(9), CByte(10)), &H0, &H8)
                WriteBytes(BitConverter.GetBytes(mTransaction))
                mTransaction = 0
            End If
            WriteDone(&HFD, 0, 0, 0)
        Catch ex As Exception
            WriteError(ex, &HFD)
        End Try
    End Sub

    Private Sub WriteReturnValues(ByVal reader As NpgsqlDataReader, ByVal outputs As List(Of String))
        Dim hasRow As Boolean = reader.Read()
        For Each param As String In outputs
            Dim column As Integer = -1
            For i As Integer = 0 To reader.FieldCount - 1
                If String.Equals(reader.GetName(i), param.TrimStart("@"c), StringComparison.OrdinalIgnoreCase) Then column = i
            Next
            If column < 0 Then Continue For
            WriteByte(&HAC)
            WriteUInt16(0)
            WriteBVarChar(param)
            WriteBytes(&H1, 0, 0, 0, 0, &H1, &H0)
            Dim kind As Char = WriteTypeInfo(reader.GetFieldType(column))
            WriteValue(kind, If(hasRow, reader.GetValue(column), DBNull.Value))
        Next
    End Sub

    Private Sub WriteResultSet(ByVal reader As NpgsqlDataReader, ByVal doneToken As Byte, ByVal doneStatus As Integer)
        Dim kinds(reader.FieldCount - 1) As Char
        WriteByte(&H81)
        WriteUInt16(reader.FieldCount)
        For i As Integer = 0 To reader.FieldCount - 1
            WriteBytes(0, 0, 0, 0, &H9, &H0)
            kinds(i) = WriteTypeInfo(reader.GetFieldType(i))
            WriteBVarChar(reader.GetName(i))
        Next
        Dim rows As Long
        While reader.Read()
            WriteByte(&HD1)
            For i As Integer = 0 To kinds.Length - 1
                WriteValue(kinds(i), reader.GetValue(i))
            Next
            rows += 1
        End While
        WriteDone(doneToken, doneStatus, &HC1, rows)
    End Sub

    ' Writes the TDS type of a PostgreSQL column and returns the letter WriteValue encodes it by.
    Private Function WriteTypeInfo(ByVal type As Type) As Char
        If type Is GetType(Integer) OrElse type Is GetType(Short) Then
            WriteBytes(&H26, 4) : Return "i"c
        ElseIf type Is GetType(Long) Then
            WriteBytes(&H26, 8) : Return "l"c
        ElseIf type Is GetType(Double) OrElse type Is GetType(Single) OrElse type Is GetType(Decimal) Then
            ' Decimal columns go out as float, so the client reads a Double. SQL Server would send
            ' decimal, and SqlDataReader would give a Decimal.
            WriteBytes(&H6D, 8) : Return "f"c
        ElseIf type Is GetType(Boolean) Then
            WriteBytes(&H68, 1) : Return "b"c
        ElseIf type Is GetType(Date) Then
            WriteBytes(&H6F, 8) : Return "d"c
        End If
        WriteByte(&HE7)
        WriteUInt16(8000)
        WriteBytes(Collation)
        Return "s"c
    End Function

    Private Sub WriteValue(ByVal kind As Char, ByVal value As Object)
        If value Is DBNull.Value Then
            If kind = "s"c Then WriteUInt16(&HFFFF) Else WriteByte(0)
            Return
        End If
        Select Case kind
            Case "i"c
                WriteByte(4) : WriteBytes(BitConverter.GetBytes(Convert.ToInt32(value)))
            Case "l"c
                WriteByte(8) : WriteBytes(BitConverter.GetBytes(Convert.ToInt64(value)))
            Case "f"c
                WriteByte(8) : WriteBytes(BitConverter.GetBytes(Convert.ToDouble(value)))
            Case "b"c
                WriteByte(1) : WriteByte(If(CBool(value), CByte(1), CByte(0)))
            Case "d"c
                Dim d As Date = CDate(value)
                WriteByte(8)
                WriteBytes(BitConverter.GetBytes(CInt((d.Date - BaseDate).TotalDays)))
                WriteBytes(BitConverter.GetBytes(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))))
            Case Else
                Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value))
                WriteUInt16(text.Length)
                WriteBytes(text)
        End Select
    End Sub

    ' An error answers as SQL Server's ERROR token, so the client raises SqlException and the
    ' connection stays usable.
    Private Sub WriteError(ByVal ex As Exception, ByVal doneToken As Byte)
        mOut = New MemoryStream
        Dim message As String = If(TypeOf ex Is PostgresException, CType(ex, PostgresException).MessageText, ex.Message)
        Dim server As String = "STANDIN"
        WriteByte(&HAA)
        WriteUInt16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        ' Every error is sent as number 50000, state 1, class 16 from server STANDIN.
        ' SqlException.Number is therefore always 50000, unlike SQL Server's own error numbers.
        WriteBytes(BitConverter.GetBytes(50000))
        WriteBytes(1, 16)
        WriteUInt16(message.Length)
        WriteBytes(Encoding.Unicode.GetBytes(message))
        WriteBVarChar(server)
        WriteBytes(0, 0, 0, 0, 0)
        WriteDone(doneToken, &H2, If(doneToken = &HFE, &HE0, 0), 0)
    End Sub

    Private Sub WriteDone(ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal rows As Long)
        WriteByte(token)
        WriteUInt16(status)
        WriteUInt16(command)
        WriteBytes(BitConverter.GetBytes(rows))
    End Sub

    Private Shared Function QuoteName(ByVal name As String) As String
        Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    Private Sub WriteBVarChar(ByVal text As String)
        WriteByte(CByte(text.Length))
        WriteBytes(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub WriteUInt16(ByVal value As Integer)
        WriteBytes(CByte(value And &HFF), CByte((value >> 8) And &HFF))
    End Sub

    Private Sub WriteByte(ByVal value As Byte)
        mOut.WriteByte(value)
    End Sub

    Private Sub WriteBytes(ParamArray ByVal values As Byte())
        mOut.Write(values, 0, values.Length)
    End Sub
End Class
