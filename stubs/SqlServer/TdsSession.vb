' SQL Server stand-in: one client connection. Reads TDS messages (PRELOGIN, LOGIN7, SQL batch,
' attention), answers with TDS tokens, and runs each batch through Statements on PostgreSQL.
Imports System.Data
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class TdsSession

    Private Const TabularResult As Byte = &H4
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly pgHost As String
    Private ReadOnly pgPort As Integer
    Private packetSize As Integer = 4096
    Private statements As Statements

    Public Sub New(client As TcpClient, pgHost As String, pgPort As Integer)
        Me.client = client
        Me.stream = client.GetStream()
        Me.pgHost = pgHost
        Me.pgPort = pgPort
    End Sub

    Public Sub Run()
        Try
            Dim type As Byte
            Dim data As Byte() = Nothing
            Do While ReadMessage(type, data)
                Select Case type
                    Case &H12 : Send(PreLoginResponse())
                    Case &H10 : If Not Login(data) Then Exit Do
                    Case &H1 : Send(Batch(data))
                    ' Each batch runs to completion before the next message is read, so nothing is
                    ' actually cancelled, unlike SQL Server.
                    Case &H6 : Send(DoneToken(&H20, 0))
                    Case Else : Send(ErrorTokens(50000, 16, $"TDS message type {type} is not supported by the stand-in."))
                End Select
            Loop
        Catch ex As IOException
        Finally
            statements?.Dispose()
            client.Close()
        End Try
    End Sub

    ' A message is one or more packets; the last one has bit 0 of the status set.
    Private Function ReadMessage(ByRef type As Byte, ByRef data As Byte()) As Boolean
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If stream.ReadAtLeast(header, 8, False) < 8 Then Return False
            type = header(0)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            stream.ReadExactly(body)
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        data = message.ToArray()
        Return True
    End Function

    Private Sub Send(payload As Byte())
        Dim offset = 0
        Dim packetId = 1
        Do
            Dim size = Math.Min(packetSize - 8, payload.Length - offset)
            Dim packet(size + 7) As Byte
            packet(0) = TabularResult
            packet(1) = If(offset + size >= payload.Length, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And 255)
            packet(6) = CByte(packetId And 255)
            Array.Copy(payload, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            packetId += 1
        Loop While offset < payload.Length
    End Sub

    ' VERSION 16.0.1000, ENCRYPTION not supported (so the login goes without TLS), INSTOPT ok, MARS off.
    Private Shared Function PreLoginResponse() As Byte()
        Return New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                           16, 0, 3, &HE8, 0, 0, 2, 0, 0}
    End Function

    Private Function Login(data As Byte()) As Boolean
        Dim requestedSize = BitConverter.ToInt32(data, 8)
        Dim clientPid = BitConverter.ToInt32(data, 16)
        Dim user = LoginField(data, 40)
        Dim database = LoginField(data, 68)
        Try
            statements = New Statements(pgHost, pgPort, user, LoginPassword(data), database, LoginField(data, 36), clientPid)
        Catch ex As Exception
            Send(ErrorTokens(18456, 14, $"Login failed for user '{user}'. {ex.Message}"))
            Return False
        End Try

        Dim reply As New TokenWriter()
        reply.EnvChange(1, database, "master")
        reply.Put(&HE3).PutUShort(8).Put(7).Put(5).PutBytes(TokenWriter.Collation).Put(0)
        reply.EnvChange(4, requestedSize.ToString(), packetSize.ToString())
        Const progName = "SQL Server stand-in"
        reply.Put(&HAD).PutUShort(CUShort(10 + 2 * progName.Length)).Put(1).PutBytes({&H74, 0, 0, 4})
        reply.BVarChar(progName).PutBytes({16, 0, 3, &HE8})
        Send(reply.Done(0, 0).ToArray())
        ' Any requested packet size is adopted as is, while SQL Server keeps it within 512 to
        ' 32767 bytes.
        packetSize = requestedSize
        Return True
    End Function

    Private Shared Function LoginField(data As Byte(), at As Integer) As String
        Return Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, at), 2 * BitConverter.ToUInt16(data, at + 2))
    End Function

    ' LOGIN7 scrambles the password: each byte has its nibbles swapped and is XORed with A5.
    Private Shared Function LoginPassword(data As Byte()) As String
        Dim bytes = Encoding.Unicode.GetBytes(LoginField(data, 44))
        For i = 0 To bytes.Length - 1
            Dim b = bytes(i) Xor &HA5
            bytes(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Return Encoding.Unicode.GetString(bytes)
    End Function

    ' SQL batch: ALL_HEADERS (its own length first), then the statement text in UTF-16.
    Private Function Batch(data As Byte()) As Byte()
        Dim headers = BitConverter.ToInt32(data, 0)
        Dim sql = Encoding.Unicode.GetString(data, headers, data.Length - headers)
        Dim result As DataTable
        Try
            result = statements.Execute(sql)
        Catch ex As Exception
            Console.WriteLine($"error: {ex.Message} in: {sql.Trim()}")
            ' Every statement failure is sent as error 50000 with severity 16, unlike SQL Server's
            ' own error number for each failure.
            Return ErrorTokens(50000, 16, ex.Message)
        End Try
        Dim reply As New TokenWriter()
        If result Is Nothing Then Return reply.Done(0, 0).ToArray()
        reply.Columns(result)
        For Each row As DataRow In result.Rows
            reply.Row(row)
        Next
        Return reply.Done(&H10, result.Rows.Count).ToArray()
    End Function

    Private Shared Function ErrorTokens(number As Integer, severity As Byte, message As String) As Byte()
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        Const server = "stand-in"
        Dim reply As New TokenWriter()
        reply.Put(&HAA).PutUShort(CUShort(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4))
        reply.PutInt(number).Put(1).Put(severity).UsVarChar(message).BVarChar(server).BVarChar("").PutInt(1)
        Return reply.Done(2, 0).ToArray()
    End Function

    Private Shared Function DoneToken(status As UShort, rows As Long) As Byte()
        Return New TokenWriter().Done(status, rows).ToArray()
    End Function

End Class

' Little-endian TDS token builder.
Public Class TokenWriter
    Private ReadOnly buffer As New MemoryStream()
    Public Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Public Function Put(value As Byte) As TokenWriter
        buffer.WriteByte(value)
        Return Me
    End Function

    Public Function PutBytes(values As Byte()) As TokenWriter
        buffer.Write(values, 0, values.Length)
        Return Me
    End Function

    Public Function PutUShort(value As UShort) As TokenWriter
        Return PutBytes(BitConverter.GetBytes(value))
    End Function

    Public Function PutInt(value As Integer) As TokenWriter
        Return PutBytes(BitConverter.GetBytes(value))
    End Function

    Public Function BVarChar(text As String) As TokenWriter
        Return Put(CByte(text.Length)).PutBytes(Encoding.Unicode.GetBytes(text))
    End Function

    Public Function UsVarChar(text As String) As TokenWriter
        Return PutUShort(CUShort(text.Length)).PutBytes(Encoding.Unicode.GetBytes(text))
    End Function

    Public Function EnvChange(type As Byte, newValue As String, oldValue As String) As TokenWriter
        Return Put(&HE3).PutUShort(CUShort(3 + 2 * (newValue.Length + oldValue.Length))).Put(type).BVarChar(newValue).BVarChar(oldValue)
    End Function

    Public Function Done(status As UShort, rows As Long) As TokenWriter
        Return Put(&HFD).PutUShort(status).PutUShort(0).PutBytes(BitConverter.GetBytes(rows))
    End Function

    Private Shared Function IsInteger(column As DataColumn) As Boolean
        Return column.DataType Is GetType(Integer) OrElse column.DataType Is GetType(Long)
    End Function

    ' COLMETADATA: integers as INTN(8), everything else as NVARCHAR(4000); every column nullable.
    Public Function Columns(table As DataTable) As TokenWriter
        Put(&H81).PutUShort(CUShort(table.Columns.Count))
        For Each column As DataColumn In table.Columns
            PutInt(0).PutUShort(1)
            If IsInteger(column) Then
                Put(&H26).Put(8)
            Else
                Put(&HE7).PutUShort(8000).PutBytes(Collation)
            End If
            BVarChar(column.ColumnName)
        Next
        Return Me
    End Function

    Public Function Row(values As DataRow) As TokenWriter
        Put(&HD1)
        For Each column As DataColumn In values.Table.Columns
            Dim value = values(column)
            If IsInteger(column) Then
                If IsDBNull(value) Then Put(0) Else Put(8).PutBytes(BitConverter.GetBytes(CLng(value)))
            ElseIf IsDBNull(value) Then
                PutUShort(&HFFFF)
            Else
                Dim text = value.ToString()
                ' Text over 4000 characters is cut off, where SQL Server would return the whole
                ' value.
                If text.Length > 4000 Then text = text.Substring(0, 4000)
                PutUShort(CUShort(2 * text.Length)).PutBytes(Encoding.Unicode.GetBytes(text))
            End If
        Next
        Return Me
    End Function

    Public Function ToArray() As Byte()
        Return buffer.ToArray()
    End Function

End Class
