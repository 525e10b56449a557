' Stand-in for Microsoft SQL Server (see README): a small TDS server on 127.0.0.1 that answers
' System.Data.SqlClient (PRELOGIN without encryption, LOGIN7, SQL batches, RPC sp_executesql)
' and hands every statement to PostgreSQL through Npgsql, one PostgreSQL database per catalog.
' Usage: SqlServer --port 14330 --pg "Host=...;Port=...;Username=..." [--load Catalog=script.sql]...
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports Npgsql

Module Program

    Public PgBase As String = "Host=127.0.0.1;Port=5432;Username=postgres"
    Public Const PacketSize As Integer = 4096

    Sub Main(args As String())
        Dim port As Integer = 14330
        Dim loads As New List(Of String)
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--port" Then port = CInt(args(i + 1))
            If args(i) = "--pg" Then PgBase = args(i + 1)
            If args(i) = "--load" Then loads.Add(args(i + 1))
        Next
        For Each l As String In loads
            Dim p As Integer = l.IndexOf("="c)
            LoadCatalog(l.Substring(0, p), l.Substring(p + 1))
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1," & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New TdsSession(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Function CatalogConnectionString(catalog As String) As String
        Return PgBase & ";Database=" & catalog & ";Options=-c DateStyle=ISO,DMY"
    End Function

    ''' <summary>Creates the PostgreSQL database of a catalog when it is missing and runs the T-SQL
    ''' script on it through the shim (batches split on GO lines).</summary>
    Sub LoadCatalog(catalog As String, script As String)
        Using admin As New NpgsqlConnection(PgBase & ";Database=postgres")
            admin.Open()
            Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname=@n", admin)
                cmd.Parameters.AddWithValue("n", catalog)
                If CLng(cmd.ExecuteScalar()) > 0 Then Return
            End Using
            Using cmd As New NpgsqlCommand("CREATE DATABASE """ & catalog.Replace("""", """""") & """ TEMPLATE template0 ENCODING 'UTF8'", admin)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Using conn As New NpgsqlConnection(CatalogConnectionString(catalog))
            conn.Open()
            Shim.Prepare(conn)
            Dim text As String = File.ReadAllText(script)
            For Each batch As String In System.Text.RegularExpressions.Regex.Split(text, "^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                For Each st As Statement In Shim.Translate(batch, Nothing)
                    Shim.Run(conn, st, Sub(r) r.Close())
                Next
            Next
        End Using
        Console.WriteLine("catalog " & catalog & " created from " & script)
    End Sub

End Module

''' <summary>One client connection: reads TDS messages and writes the replies.</summary>
Class TdsSession

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private pg As NpgsqlConnection
    Private catalog As String = ""
    Private outBuf As New MemoryStream
    Private outType As Byte = 4

    Sub New(c As TcpClient)
        client = c
        stream = c.GetStream()
    End Sub

    Sub Run()
        Try
            Do
                Dim msgType As Byte
                Dim payload As Byte() = ReadMessage(msgType)
                If payload Is Nothing Then Exit Do
                Select Case msgType
                    Case &H12 : PreLogin()
                    Case &H10 : Login(payload)
                    Case &H1 : Batch(payload)
                    Case &H3 : Rpc(payload)
                    Case &H6 : WriteDone(&HFD, &H20, 0) : Flush()
                    ' A transaction-manager request gets only a bare DONE here: nothing is begun,
                    ' committed or rolled back in PostgreSQL, and no transaction ENVCHANGE is
                    ' sent. SQL Server carries out the request and returns the transaction
                    ' descriptor, so statements inside a SqlTransaction here still run one by one
                    ' in autocommit.
                    Case &HE : WriteDone(&HFD, 0, 0) : Flush()
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.WriteLine("session error: " & ex.ToString())
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef msgType As Byte) As Byte()
        Dim all As New MemoryStream
        Do
            Dim head(7) As Byte
            If Not ReadExact(head, 8) Then Return Nothing
            msgType = head(0)
            Dim length As Integer = (CInt(head(2)) << 8) Or head(3)
            Dim body(length - 9) As Byte
            If length > 8 AndAlso Not ReadExact(body, length - 8) Then Return Nothing
            all.Write(body, 0, length - 8)
            If (head(1) And 1) = 1 Then Return all.ToArray()
        Loop
    End Function

    Private Function ReadExact(buf As Byte(), count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = stream.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

#Region "Output"

    Private Sub Flush()
        Dim data As Byte() = outBuf.ToArray()
        outBuf = New MemoryStream
        Dim pos As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim n As Integer = Math.Min(PacketSize - 8, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim head As Byte() = {outType, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 1, packetId, 0}
            stream.Write(head, 0, 8)
            stream.Write(data, pos, n)
            pos += n
            packetId = CByte((packetId + 1) Mod 256)
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub

    Private Sub B(v As Integer)
        outBuf.WriteByte(CByte(v And &HFF))
    End Sub
    Private Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Private Sub U32(v As Long)
        outBuf.Write(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)), 0, 4)
    End Sub
    Private Sub U64(v As Long)
        outBuf.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub
    Private Sub Bytes(v As Byte())
        outBuf.Write(v, 0, v.Length)
    End Sub
    Private Sub BVarchar(s As String)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Private Sub UsVarchar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private Sub WriteDone(token As Integer, status As Integer, count As Long, Optional curCmd As Integer = 0)
        B(token) : U16(status) : U16(curCmd) : U64(count)
    End Sub

    Private Sub WriteEnvChange(kind As Integer, newValue As String, oldValue As String)
        Dim body As New MemoryStream
        body.WriteByte(CByte(kind))
        body.WriteByte(CByte(newValue.Length)) : body.Write(Encoding.Unicode.GetBytes(newValue))
        body.WriteByte(CByte(oldValue.Length)) : body.Write(Encoding.Unicode.GetBytes(oldValue))
        B(&HE3) : U16(CInt(body.Length)) : Bytes(body.ToArray())
    End Sub

    Private Sub WriteError(number As Integer, message As String)
        Dim body As New MemoryStream
        Dim w As New BinaryWriter(body)
        w.Write(number) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
        w.Write(CByte(9)) : w.Write(Encoding.Unicode.GetBytes("localhost"))
        w.Write(CByte(0)) : w.Write(1)
        B(&HAA) : U16(CInt(body.Length)) : Bytes(body.ToArray())
    End Sub

#End Region

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator
        Dim opts As Byte() = {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
                              15, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0}
        Bytes(opts)
        Flush()
    End Sub

    Private Sub Login(p As Byte())
        ' The user name and password in LOGIN7 are never read, so any login succeeds, unlike SQL
        ' Server, which checks them; only the database name is taken from the packet.
        Dim ib As Integer = BitConverter.ToUInt16(p, 68)
        Dim cch As Integer = BitConverter.ToUInt16(p, 70)
        catalog = Encoding.Unicode.GetString(p, ib, cch * 2)
        ' An empty database name becomes master here, whereas SQL Server opens the login's default
        ' database.
        If catalog = "" Then catalog = "master"
        Try
            pg = New NpgsqlConnection(CatalogConnectionString(catalog))
            pg.Open()
            Shim.Prepare(pg)
        Catch ex As Exception
            WriteError(4060, "Cannot open database """ & catalog & """ requested by the login. The login failed. " & ex.Message)
            WriteDone(&HFD, 2, 0)
            Flush()
            Return
        End Try
        WriteEnvChange(1, catalog, "master")
        Dim coll As Byte() = {7, 5, &H9, &H4, &HD0, &H0, &H34, 0}
        B(&HE3) : U16(coll.Length) : Bytes(coll)
        ' The packet size is fixed and reported as both old and new value, so the size the client
        ' asks for in LOGIN7 is ignored, unlike SQL Server, which agrees on the requested size
        ' within its limits.
        WriteEnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        Dim ack As New MemoryStream
        ack.WriteByte(1)
        ack.Write({&H74, 0, 0, &H4})
        Dim name As String = "Microsoft SQL Server"
        ack.WriteByte(CByte(name.Length)) : ack.Write(Encoding.Unicode.GetBytes(name))
        ack.Write({15, 0, 7, &HD0})
        B(&HAD) : U16(CInt(ack.Length)) : Bytes(ack.ToArray())
        WriteDone(&HFD, 0, 0)
        Flush()
    End Sub

    Private Shared Function SkipAllHeaders(p As Byte()) As Integer
        Dim total As Integer = BitConverter.ToInt32(p, 0)
        ' A request without ALL_HEADERS starts directly with text, whose first bytes are never
        ' a plausible header length.
        If total >= 4 AndAlso total <= p.Length AndAlso total < 1024 Then Return total
        Return 0
    End Function

    Private Sub Batch(p As Byte())
        Dim start As Integer = SkipAllHeaders(p)
        Dim sql As String = Encoding.Unicode.GetString(p, start, p.Length - start)
        Execute(sql, Nothing, False)
    End Sub

    Private Sub Rpc(p As Byte())
        Dim r As New TdsReader(p, SkipAllHeaders(p))
        Dim nameLen As Integer = r.U16()
        Dim proc As String
        If nameLen = &HFFFF Then
            proc = "#" & r.U16()
        Else
            proc = r.Str(nameLen)
        End If
        r.U16() ' option flags
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.Pos < p.Length
            Dim pname As String = r.Str(r.U8())
            ' The status byte is read and dropped, so OUTPUT parameters get no RETURNVALUE token
            ' back, whereas SQL Server returns their values after the call.
            r.U8() ' status flags
            values.Add(New KeyValuePair(Of String, Object)(pname, r.TypedValue()))
        End While
        ' Only sp_executesql, by name or by its procedure id, is run; SQL Server would execute any
        ' stored procedure or other special procedure id.
        If proc <> "#10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            WriteError(2812, "Could not find stored procedure '" & proc & "'.")
            WriteDone(&HFE, 2, 0)
            Flush()
            Return
        End If
        Dim sql As String = CStr(values(0).Value)
        Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 2 To values.Count - 1
            params(values(i).Key) = values(i).Value
        Next
        Execute(sql, params, True)
    End Sub

    Private Sub Execute(sql As String, params As Dictionary(Of String, Object), isRpc As Boolean)
        Dim doneToken As Integer = If(isRpc, &HFF, &HFD)
        Dim failed As Boolean = False
        Try
            Dim statements As List(Of Statement) = Shim.Translate(sql, params)
            For i As Integer = 0 To statements.Count - 1
                Dim more As Integer = If(isRpc OrElse i < statements.Count - 1, 1, 0)
                Dim st As Statement = statements(i)
                Dim isSelect As Boolean = False
                Dim affected As Long = Shim.Run(pg, st, Sub(reader)
                                                            isSelect = True
                                                            WriteResult(reader, st.OriginalText)
                                                        End Sub)
                ' A count goes out for every statement that reports one, whatever SET NOCOUNT
                ' says, since Translate turns that SET into a no-op; SQL Server leaves the count
                ' flag off under NOCOUNT ON.
                If affected >= 0 Then
                    WriteDone(doneToken, &H10 Or more, affected, If(isSelect, &HC1, 0))
                Else
                    WriteDone(doneToken, more, 0)
                End If
            Next
            If statements.Count = 0 AndAlso Not isRpc Then WriteDone(&HFD, 0, 0)
        Catch ex As PostgresException
            Console.WriteLine("error " & ex.MessageText & " in: " & sql)
            WriteError(Shim.ErrorNumber(ex), ex.MessageText)
            failed = True
        Catch ex As Exception When TypeOf ex IsNot IOException
            WriteError(50000, ex.Message)
            failed = True
        End Try
        If failed Then
            If isRpc Then
                WriteDone(&HFF, 2 Or 1, 0)
            Else
                WriteDone(&HFD, 2, 0)
                Flush()
                Return
            End If
        End If
        If isRpc Then
            B(&H79) : U32(0)
            WriteDone(&HFE, 0, 0)
        End If
        Flush()
    End Sub

#Region "Result sets"

    Private Enum Kind
        Bit
        Int
        Dec
        Flt
        Dtm
        Str
        Bin
    End Enum

    ''' <summary>Sends the rows of a PostgreSQL result as SQL Server types: bit, int, decimal,
    ''' float, datetime, nvarchar and varbinary.</summary>
    Private Sub WriteResult(reader As NpgsqlDataReader, originalSql As String)
        Dim n As Integer = reader.FieldCount
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim vals(n - 1) As Object
            reader.GetValues(vals)
            rows.Add(vals)
        End While
        Dim kinds(n - 1) As Kind
        Dim sizes(n - 1) As Integer
        Dim scales(n - 1) As Integer
        For c As Integer = 0 To n - 1
            Dim t As Type = reader.GetFieldType(c)
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Boolean : kinds(c) = Kind.Bit : sizes(c) = 1
                Case TypeCode.Int16 : kinds(c) = Kind.Int : sizes(c) = 2
                Case TypeCode.Int32 : kinds(c) = Kind.Int : sizes(c) = 4
                Case TypeCode.Int64 : kinds(c) = Kind.Int : sizes(c) = 8
                Case TypeCode.Decimal : kinds(c) = Kind.Dec : sizes(c) = 17
                Case TypeCode.Single : kinds(c) = Kind.Flt : sizes(c) = 4
                Case TypeCode.Double : kinds(c) = Kind.Flt : sizes(c) = 8
                Case TypeCode.DateTime : kinds(c) = Kind.Dtm : sizes(c) = 8
                Case Else
                    ' Every type without a case above, such as uuid or time, goes out as nvarchar
                    ' text, so SqlClient returns a string where SQL Server would send
                    ' uniqueidentifier or time.
                    If t Is GetType(Byte()) Then kinds(c) = Kind.Bin Else kinds(c) = Kind.Str
                    sizes(c) = 8000
            End Select
            For Each row As Object() In rows
                If kinds(c) = Kind.Dec AndAlso TypeOf row(c) Is Decimal Then
                    scales(c) = Math.Max(scales(c), CDec(row(c)).Scale)
                ElseIf kinds(c) = Kind.Str AndAlso row(c) IsNot DBNull.Value Then
                    row(c) = If(TypeOf row(c) Is DateTimeOffset OrElse TypeOf row(c) Is TimeSpan OrElse TypeOf row(c) Is DateOnly, row(c).ToString(), Convert.ToString(row(c), Globalization.CultureInfo.InvariantCulture))
                    If CStr(row(c)).Length > 4000 Then sizes(c) = &HFFFF
                ElseIf kinds(c) = Kind.Bin AndAlso row(c) IsNot DBNull.Value Then
                    If CType(row(c), Byte()).Length > 8000 Then sizes(c) = &HFFFF
                End If
            Next
        Next

        B(&H81) : U16(n)
        For c As Integer = 0 To n - 1
            ' Every column is sent with user type 0 and flags marking it only as nullable, so
            ' SqlClient sees no identity or NOT NULL column, unlike SQL Server, which sends the
            ' column's real flags.
            U32(0) : U16(1)
            Select Case kinds(c)
                Case Kind.Bit : B(&H68) : B(1)
                Case Kind.Int : B(&H26) : B(sizes(c))
                ' Decimals always claim precision 38 and the largest scale seen in the rows, 0
                ' when all are NULL, while SQL Server sends the declared precision and scale.
                Case Kind.Dec : B(&H6A) : B(17) : B(38) : B(scales(c))
                Case Kind.Flt : B(&H6D) : B(sizes(c))
                Case Kind.Dtm : B(&H6F) : B(8)
                ' Text columns declare nvarchar(4000) or nvarchar(max), and binary ones
                ' varbinary(8000) or max, chosen by the longest value in the rows rather than the
                ' declared length SQL Server would report.
                Case Kind.Str : B(&HE7) : U16(sizes(c)) : Bytes(Collation)
                Case Kind.Bin : B(&HA5) : U16(sizes(c))
            End Select
            BVarchar(Shim.ColumnName(pg, reader.GetName(c), originalSql))
        Next

        For Each row As Object() In rows
            B(&HD1)
            For c As Integer = 0 To n - 1
                Dim v As Object = row(c)
                Dim isNull As Boolean = v Is DBNull.Value OrElse v Is Nothing
                Select Case kinds(c)
                    Case Kind.Bit
                        If isNull Then B(0) Else B(1) : B(If(CBool(v), 1, 0))
                    Case Kind.Int
                        If isNull Then
                            B(0)
                        Else
                            B(sizes(c))
                            Dim l As Long = Convert.ToInt64(v)
                            For k As Integer = 0 To sizes(c) - 1
                                B(CInt((l >> (8 * k)) And &HFF))
                            Next
                        End If
                    Case Kind.Dec
                        If isNull Then
                            B(0)
                        Else
                            Dim d As Decimal = CDec(v)
                            Dim bits As Integer() = Decimal.GetBits(d)
                            Dim mant As New BigInteger(New Byte() {
                                CByte(bits(0) And &HFF), CByte((bits(0) >> 8) And &HFF), CByte((bits(0) >> 16) And &HFF), CByte((bits(0) >> 24) And &HFF),
                                CByte(bits(1) And &HFF), CByte((bits(1) >> 8) And &HFF), CByte((bits(1) >> 16) And &HFF), CByte((bits(1) >> 24) And &HFF),
                                CByte(bits(2) And &HFF), CByte((bits(2) >> 8) And &HFF), CByte((bits(2) >> 16) And &HFF), CByte((bits(2) >> 24) And &HFF), 0})
                            mant *= BigInteger.Pow(10, scales(c) - d.Scale)
                            Dim raw As Byte() = mant.ToByteArray()
                            B(17) : B(If(d < 0, 0, 1))
                            For k As Integer = 0 To 15
                                B(If(k < raw.Length, raw(k), 0))
                            Next
                        End If
                    Case Kind.Flt
                        If isNull Then
                            B(0)
                        ElseIf sizes(c) = 4 Then
                            B(4) : Bytes(BitConverter.GetBytes(CSng(v)))
                        Else
                            B(8) : Bytes(BitConverter.GetBytes(CDbl(v)))
                        End If
                    Case Kind.Dtm
                        If isNull Then
                            B(0)
                        Else
                            Dim dt As DateTime = CDate(v)
                            Dim days As Integer = CInt((dt.Date - New DateTime(1900, 1, 1)).TotalDays)
                            Dim ticks As Long = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                            B(8) : U32(days) : U32(ticks)
                        End If
                    Case Kind.Str, Kind.Bin
                        Dim data As Byte() = Nothing
                        If Not isNull Then data = If(kinds(c) = Kind.Str, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte()))
                        If sizes(c) = &HFFFF Then
                            If isNull Then
                                U64(-1)
                            Else
                                U64(data.Length)
                                If data.Length > 0 Then U32(data.Length) : Bytes(data)
                                U32(0)
                            End If
                        ElseIf isNull Then
                            U16(&HFFFF)
                        Else
                            U16(data.Length) : Bytes(data)
                        End If
                End Select
            Next
        Next
    End Sub

#End Region

End Class

''' <summary>Reads the typed parameter values of an RPC request.</summary>
Class TdsReader
    Private ReadOnly p As Byte()
    Public Pos As Integer

    Sub New(data As Byte(), start As Integer)
        p = data
        Pos = start
    End Sub

    Function U8() As Integer
        Pos += 1
        Return p(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(p, Pos - 2)
    End Function
    Function U32() As Long
        Pos += 4
        Return BitConverter.ToUInt32(p, Pos - 4)
    End Function
    Function Str(chars As Integer) As String
        Pos += chars * 2
        Return Encoding.Unicode.GetString(p, Pos - chars * 2, chars * 2)
    End Function
    Function Raw(count As Integer) As Byte()
        Dim r(count - 1) As Byte
        Array.Copy(p, Pos, r, 0, count)
        Pos += count
        Return r
    End Function

    ''' <summary>TYPE_INFO followed by the value; Nothing stands for NULL.</summary>
    Function TypedValue() As Object
        Dim t As Integer = U8()
        Select Case t
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD ' nvarchar, varchar, nchar, char, varbinary, binary
                Dim maxLen As Integer = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Pos += 5
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp()
                Else
                    Dim l As Integer = U16()
                    If l = &HFFFF Then Return Nothing
                    data = Raw(l)
                End If
                If data Is Nothing Then Return Nothing
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(data)
                If t = &HA7 OrElse t = &HAF Then Return Encoding.Latin1.GetString(data)
                Return data
            Case &H63, &H23, &H22 ' ntext, text, image
                U32()
                If t <> &H22 Then Pos += 5
                Pos += U16() * 2 ' table name parts
                Dim textPtr As Integer = U8()
                If textPtr = 0 Then Return Nothing
                Pos += textPtr + 8
                Dim l As Integer = CInt(U32())
                Dim data As Byte() = Raw(l)
                If t = &H63 Then Return Encoding.Unicode.GetString(data)
                If t = &H23 Then Return Encoding.Latin1.GetString(data)
                Return data
            Case &H26, &H68, &H6D, &H6F, &H24 ' intn, bitn, fltn, datetimn, guid
                U8()
                Dim l As Integer = U8()
                If l = 0 Then Return Nothing
                Dim data As Byte() = Raw(l)
                Select Case t
                    Case &H26
                        Select Case l
                            Case 1 : Return CLng(data(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(data, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(data, 0))
                            Case Else : Return BitConverter.ToInt64(data, 0)
                        End Select
                    Case &H68 : Return data(0) <> 0
                    Case &H6D : Return If(l = 4, CDbl(BitConverter.ToSingle(data, 0)), BitConverter.ToDouble(data, 0))
                    Case &H6F
                        If l = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(data, 4) / 0.3))
                    Case Else : Return New Guid(data)
                End Select
            Case &H6A, &H6C ' decimal, numeric
                U8()
                U8()
                Dim scale As Integer = U8()
                Dim l As Integer = U8()
                If l = 0 Then Return Nothing
                Dim sign As Integer = U8()
                Dim mag As New BigInteger(Raw(l - 1).Concat(New Byte() {0}).ToArray())
                Dim d As Decimal = CDec(mag) / CDec(Math.Pow(10, scale))
                Return If(sign = 1, d, -d)
            Case &H2A, &H28, &H29 ' datetime2, date, time
                Dim scale As Integer = If(t = &H28, 0, U8())
                Dim l As Integer = U8()
                If l = 0 Then Return Nothing
                Dim data As Byte() = Raw(l)
                Dim dt As New DateTime(1, 1, 1)
                Dim tl As Integer = If(t = &H28, 0, l - If(t = &H29, 0, 3))
                If tl > 0 Then
                    Dim units As Long = 0
                    For k As Integer = tl - 1 To 0 Step -1
                        units = (units << 8) Or data(k)
                    Next
                    dt = dt.AddTicks(units * CLng(Math.Pow(10, 7 - scale)))
                End If
                If t <> &H29 Then dt = dt.AddDays(data(tl) Or (CInt(data(tl + 1)) << 8) Or (CInt(data(tl + 2)) << 16))
                Return dt
            Case &H30, &H34, &H38, &H7F, &H32 ' tinyint, smallint, int, bigint, bit (fixed length)
                Select Case t
                    Case &H30 : Return CLng(U8())
                    Case &H34 : Return CLng(BitConverter.ToInt16(Raw(2), 0))
                    Case &H38 : Return CLng(BitConverter.ToInt32(Raw(4), 0))
                    Case &H7F : Return BitConverter.ToInt64(Raw(8), 0)
                    Case Else : Return U8() <> 0
                End Select
            Case Else
                Throw New NotSupportedException("parameter type 0x" & t.ToString("X2"))
        End Select
    End Function

    Private Function Plp() As Byte()
        Dim total As ULong = BitConverter.ToUInt64(p, Pos)
        Pos += 8
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim l As Integer = CInt(U32())
            If l = 0 Then Exit Do
            ms.Write(p, Pos, l)
            Pos += l
        Loop
        Return ms.ToArray()
    End Function
End Class
