' Part of the SQL Server stand-in (see Program.vb): the thin T-SQL shim. It rewrites only what the
' project's SQL needs ([names], [dbo]., TOP n, T-SQL types and IDENTITY in DDL, SET IDENTITY_INSERT,
' parameters, @@IDENTITY: the id_sys of the session's last insert) and lets PostgreSQL do the work;
' Prepare gives each database a datetime domain, a + operator for text, YEAR and FORMAT, and
' case-insensitive text (citext) as SQL Server's collation.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Text
Imports Npgsql

Class Statement
    Public Sql As String
    Public OriginalText As String
    Public NoOp As Boolean
    Public IdentityOffTable As String
    Public Insert As Boolean
    Public DdlNames As New List(Of String)
End Class

Module Shim

    ''' <summary>
    ''' FORMAT here takes only a timestamp and turns only yyyy, dd, HH, mm and ss into to_char
    ''' patterns, while SQL Server's FORMAT accepts any .NET format string and a culture; YEAR
    ''' likewise takes only a timestamp.
    ''' </summary>
    Private Const Setup As String =
        "CREATE EXTENSION IF NOT EXISTS citext;" &
        "CREATE DOMAIN datetime AS timestamp(3);" &
        "CREATE DOMAIN smalldatetime AS timestamp(0);" &
        "CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);" &
        "CREATE FUNCTION tds_citextcat(citext, citext) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text || $2::text';" &
        "CREATE OPERATOR + (LEFTARG = citext, RIGHTARG = citext, FUNCTION = tds_citextcat);" &
        "UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype;" &
        "CREATE FUNCTION tds_num2bool(numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> 0';" &
        "CREATE CAST (numeric AS boolean) WITH FUNCTION tds_num2bool(numeric) AS ASSIGNMENT;" &
        "CREATE FUNCTION tds_citext_eq_num(citext, numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::text::numeric = $2';" &
        "CREATE OPERATOR = (LEFTARG = citext, RIGHTARG = numeric, FUNCTION = tds_citext_eq_num);" &
        "CREATE FUNCTION year(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::integer';" &
        "CREATE FUNCTION format(timestamp, text) RETURNS text LANGUAGE sql IMMUTABLE AS " &
        "$$SELECT to_char($1, replace(replace(replace(replace(replace($2, 'yyyy', 'YYYY'), 'dd', 'DD'), 'HH', 'HH24'), 'mm', 'MI'), 'ss', 'SS'))$$;" &
        "CREATE TABLE tds_colnames (lname text PRIMARY KEY, name text NOT NULL);"

    Private ReadOnly Names As New ConcurrentDictionary(Of String, ConcurrentDictionary(Of String, String))

    Private ReadOnly TypeMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"nvarchar", "citext"}, {"varchar", "citext"}, {"nchar", "citext"}, {"char", "citext"},
        {"ntext", "citext"}, {"text", "citext"}, {"sysname", "citext"}, {"bit", "boolean"},
        {"money", "numeric(19,4)"}, {"smallmoney", "numeric(10,4)"}, {"tinyint", "smallint"},
        {"float", "float8"}, {"real", "float4"}, {"image", "bytea"}, {"varbinary", "bytea"},
        {"binary", "bytea"}, {"uniqueidentifier", "uuid"}, {"datetime2", "timestamp"}}

    ''' <summary>Makes a database ready for T-SQL once, and loads its column names.</summary>
    Sub Prepare(conn As NpgsqlConnection)
        SyncLock Names
            Using cmd As New NpgsqlCommand("SELECT to_regclass('tds_colnames') IS NULL", conn)
                If CBool(cmd.ExecuteScalar()) Then
                    Using setupCmd As New NpgsqlCommand(Setup, conn)
                        setupCmd.ExecuteNonQuery()
                    End Using
                    conn.ReloadTypes()
                End If
            End Using
            If Not Names.ContainsKey(conn.Database) Then
                Dim map As New ConcurrentDictionary(Of String, String)
                Using cmd As New NpgsqlCommand("SELECT lname, name FROM tds_colnames", conn)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            map(r.GetString(0)) = r.GetString(1)
                        End While
                    End Using
                End Using
                Names(conn.Database) = map
            End If
        End SyncLock
    End Sub

    ''' <summary>The name SQL Server would give a result column: as written in the query, else as
    ''' the table defines it (PostgreSQL folds unquoted names to lower case).</summary>
    Function ColumnName(conn As NpgsqlConnection, pgName As String, originalSql As String) As String
        For Each m As RegularExpressions.Match In RegularExpressions.Regex.Matches(originalSql, "[\p{L}_][\p{L}\p{N}_]*")
            If String.Equals(m.Value, pgName, StringComparison.OrdinalIgnoreCase) Then Return m.Value
        Next
        Dim map As ConcurrentDictionary(Of String, String) = Nothing
        Dim name As String = Nothing
        If Names.TryGetValue(conn.Database, map) AndAlso map.TryGetValue(pgName.ToLowerInvariant(), name) Then Return name
        Return pgName
    End Function

    ''' <summary>
    ''' Only these SQLSTATE codes get a SQL Server error number; every other error becomes 50000,
    ''' and the message text stays PostgreSQL's own rather than SQL Server's wording.
    ''' </summary>
    Function ErrorNumber(ex As PostgresException) As Integer
        Select Case ex.SqlState
            Case "42P01" : Return 208
            Case "42703" : Return 207
            Case "42701" : Return 2705
            Case "42P07" : Return 2714
            Case "23505" : Return 2627
            Case "22P02", "22007", "22008" : Return 241
            Case "42601" : Return 102
            Case Else : Return 50000
        End Select
    End Function

    ''' <summary>Runs one statement; calls onResult for a result set. Returns the rows affected or
    ''' returned, or -1 where SQL Server sends no count.</summary>
    Function Run(conn As NpgsqlConnection, st As Statement, onResult As Action(Of NpgsqlDataReader)) As Long
        If st.NoOp Then Return -1
        If st.IdentityOffTable IsNot Nothing Then
            Dim t As String = st.IdentityOffTable
            Using cmd As New NpgsqlCommand("SELECT setval(pg_get_serial_sequence('" & t & "', 'id_sys'), coalesce(max(id_sys), 0) + 1, false) FROM " & t, conn)
                cmd.ExecuteNonQuery()
            End Using
            Return -1
        End If
        Dim result As Long
        Dim identity As Object = Nothing
        Using cmd As New NpgsqlCommand(st.Sql, conn)
            Using r = cmd.ExecuteReader()
                If st.Insert Then
                    ' The inserted rows come back through RETURNING *; only their id_sys is kept.
                    While r.Read()
                        For c As Integer = 0 To r.FieldCount - 1
                            If r.GetName(c).Equals("id_sys", StringComparison.OrdinalIgnoreCase) Then identity = r.GetValue(c)
                        Next
                    End While
                ElseIf r.FieldCount > 0 Then
                    onResult(r)
                End If
                r.Close()
                result = r.RecordsAffected
            End Using
        End Using
        ' An insert into a table without an id_sys column leaves the previous value in place,
        ' whereas SQL Server sets @@IDENTITY to NULL after an insert that touches no identity
        ' column; for a multi-row insert the value kept is that of the last row returned.
        If identity IsNot Nothing Then
            Using cmd As New NpgsqlCommand("SELECT set_config('tds.identity', @v, false)", conn)
                cmd.Parameters.AddWithValue("v", Convert.ToString(identity, CultureInfo.InvariantCulture))
                cmd.ExecuteNonQuery()
            End Using
        End If
        If st.DdlNames.Count > 0 Then
            Dim map As ConcurrentDictionary(Of String, String) = Names.GetOrAdd(conn.Database, Function(k) New ConcurrentDictionary(Of String, String))
            For Each n As String In st.DdlNames
                If map.TryAdd(n.ToLowerInvariant(), n) Then
                    Using cmd As New NpgsqlCommand("INSERT INTO tds_colnames VALUES (@l, @n) ON CONFLICT DO NOTHING", conn)
                        cmd.Parameters.AddWithValue("l", n.ToLowerInvariant())
                        cmd.Parameters.AddWithValue("n", n)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
            result = -1
        End If
        Return result
    End Function

#Region "Translation"

    Private Enum TokKind
        Word
        Str
        Param
        Other
    End Enum

    Private Class Tok
        Public Kind As TokKind
        Public Text As String
        Public Pre As String = ""
        Public Bracketed As Boolean
    End Class

    Private Function Tokenize(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i As Integer = 0
        Dim pre As New StringBuilder
        While i < sql.Length
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then
                pre.Append(c) : i += 1 : Continue While
            End If
            If c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                End While
                pre.Append(" ") : Continue While
            End If
            If c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e As Integer = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
                pre.Append(" ") : Continue While
            End If
            Dim t As New Tok With {.Pre = pre.ToString()}
            pre.Clear()
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder
                i += 1
                While i < sql.Length
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2 : Continue While
                        End If
                        i += 1 : Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                t.Kind = TokKind.Str : t.Text = sb.ToString()
            ElseIf c = "["c Then
                Dim e As Integer = sql.IndexOf("]"c, i)
                t.Kind = TokKind.Word : t.Bracketed = True : t.Text = sql.Substring(i + 1, e - i - 1)
                i = e + 1
            ElseIf c = "@"c OrElse Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s As Integer = i
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse (sql(i) = "."c AndAlso Char.IsDigit(sql(s))))
                    i += 1
                End While
                t.Text = sql.Substring(s, i - s)
                t.Kind = If(c = "@"c, TokKind.Param, TokKind.Word)
            Else
                Dim two As String = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "<=" OrElse two = ">=" OrElse two = "!=" Then
                    t.Text = two : i += 2
                Else
                    t.Text = c : i += 1
                End If
                t.Kind = TokKind.Other
            End If
            toks.Add(t)
        End While
        Return toks
    End Function

    Private Function Quote(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Private Function Literal(v As Object) As String
        If v Is Nothing OrElse v Is DBNull.Value Then Return "NULL"
        Select Case True
            Case TypeOf v Is String : Return Quote(CStr(v))
            Case TypeOf v Is Boolean : Return If(CBool(v), "1", "0")
            Case TypeOf v Is Decimal
                Dim d As Decimal = CDec(v)
                Return If(d = Decimal.Truncate(d), Decimal.Truncate(d).ToString(CultureInfo.InvariantCulture), d.ToString(CultureInfo.InvariantCulture))
            Case TypeOf v Is Double : Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
            Case TypeOf v Is Long : Return CLng(v).ToString(CultureInfo.InvariantCulture)
            Case TypeOf v Is DateTime : Return Quote(CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
            Case TypeOf v Is Byte() : Return "'\x" & Convert.ToHexString(CType(v, Byte())) & "'"
            Case Else : Return Quote(Convert.ToString(v, CultureInfo.InvariantCulture))
        End Select
    End Function

    ''' <summary>Splits a batch on ; and turns each statement into PostgreSQL.</summary>
    Function Translate(sql As String, params As Dictionary(Of String, Object)) As List(Of Statement)
        Dim result As New List(Of Statement)
        Dim all As List(Of Tok) = Tokenize(sql)
        Dim current As New List(Of Tok)
        Dim depth As Integer = 0
        For Each t As Tok In all.Concat({New Tok With {.Kind = TokKind.Other, .Text = ";"}})
            If t.Kind = TokKind.Other AndAlso t.Text = "(" Then depth += 1
            If t.Kind = TokKind.Other AndAlso t.Text = ")" Then depth -= 1
            ' Statements are split only at semicolons outside parentheses, so two T-SQL statements
            ' written one after another without a semicolon, which SQL Server accepts, reach
            ' PostgreSQL as one statement.
            If t.Kind = TokKind.Other AndAlso t.Text = ";" AndAlso depth <= 0 Then
                If current.Count > 0 Then result.Add(TranslateStatement(current, params))
                current = New List(Of Tok)
            Else
                current.Add(t)
            End If
        Next
        Return result
    End Function

    Private Function IsWord(t As Tok, w As String) As Boolean
        Return t IsNot Nothing AndAlso t.Kind = TokKind.Word AndAlso Not t.Bracketed AndAlso String.Equals(t.Text, w, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function SkipGroup(toks As List(Of Tok), i As Integer) As Integer
        ' i is at "("; returns the index after the matching ")".
        Dim depth As Integer = 0
        Do
            If toks(i).Kind = TokKind.Other AndAlso toks(i).Text = "(" Then depth += 1
            If toks(i).Kind = TokKind.Other AndAlso toks(i).Text = ")" Then depth -= 1
            i += 1
        Loop While depth > 0 AndAlso i < toks.Count
        Return i
    End Function

    Private Function TranslateStatement(toks As List(Of Tok), params As Dictionary(Of String, Object)) As Statement
        Dim st As New Statement
        st.OriginalText = String.Concat(toks.Select(Function(t) t.Pre & If(t.Bracketed, "[" & t.Text & "]", t.Text)))
        Dim first As Tok = toks(0)
        ' Every SET except IDENTITY_INSERT ... OFF does nothing here: SET NOCOUNT, SET DATEFORMAT
        ' and IDENTITY_INSERT ON have no effect. Explicit values go into identity columns even
        ' without ON because those columns are generated by default, unlike SQL Server, which
        ' rejects them unless IDENTITY_INSERT is ON.
        If IsWord(first, "SET") Then
            If toks.Count >= 4 AndAlso IsWord(toks(1), "IDENTITY_INSERT") AndAlso IsWord(toks(toks.Count - 1), "OFF") Then
                st.IdentityOffTable = String.Concat(toks.Skip(2).Take(toks.Count - 3).Where(Function(t) Not (t.Bracketed AndAlso t.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase))).Select(Function(t) t.Text)).TrimStart("."c).ToLowerInvariant()
            Else
                st.NoOp = True
            End If
            Return st
        End If
        Dim ddl As Boolean = IsWord(first, "CREATE") OrElse IsWord(first, "ALTER")
        Dim createTable As Boolean = IsWord(first, "CREATE") AndAlso toks.Count > 1 AndAlso IsWord(toks(1), "TABLE")
        Dim out As New StringBuilder
        Dim limit As String = Nothing
        Dim i As Integer = 0
        Dim prev As Tok = Nothing
        While i < toks.Count
            Dim t As Tok = toks(i)
            Dim nxt As Tok = If(i + 1 < toks.Count, toks(i + 1), Nothing)
            Dim text As String = t.Text
            Select Case t.Kind
                Case TokKind.Str
                    text = Quote(t.Text)
                Case TokKind.Param
                    If params IsNot Nothing AndAlso params.ContainsKey(t.Text) Then text = Literal(params(t.Text))
                    If t.Text.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase) Then text = "nullif(current_setting('tds.identity', true), '')::numeric"
                Case TokKind.Other
                Case TokKind.Word
                    If t.Bracketed AndAlso t.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso nxt IsNot Nothing AndAlso nxt.Text = "." Then
                        If i + 2 < toks.Count Then toks(i + 2).Pre = t.Pre
                        i += 2 : Continue While
                    End If
                    ' Only TOP followed by a plain number is rewritten, and its LIMIT goes at the
                    ' end of the whole statement; SQL Server also takes TOP (n) and TOP ...
                    ' PERCENT and applies TOP to the query where it stands.
                    If IsWord(t, "TOP") AndAlso nxt IsNot Nothing AndAlso Char.IsDigit(nxt.Text(0)) Then
                        limit = nxt.Text : i += 2 : Continue While
                    End If
                    If ddl Then
                        If TypeMap.ContainsKey(t.Text) AndAlso prev IsNot Nothing AndAlso prev.Kind = TokKind.Word Then
                            text = TypeMap(t.Text)
                            If nxt IsNot Nothing AndAlso nxt.Text = "(" AndAlso text <> "float8" Then
                                out.Append(t.Pre).Append(text)
                                prev = t
                                i = SkipGroup(toks, i + 1) : Continue While
                            End If
                        ElseIf IsWord(t, "IDENTITY") AndAlso nxt IsNot Nothing AndAlso nxt.Text = "(" Then
                            ' The seed and increment in IDENTITY(seed, increment) are dropped, so
                            ' numbering starts at 1 and steps by 1 whatever the T-SQL asked for.
                            out.Append(t.Pre).Append("GENERATED BY DEFAULT AS IDENTITY")
                            prev = t
                            i = SkipGroup(toks, i + 1) : Continue While
                        ElseIf IsWord(t, "CLUSTERED") OrElse IsWord(t, "NONCLUSTERED") OrElse IsWord(t, "ASC") OrElse IsWord(t, "DESC") Then
                            i += 1 : Continue While
                        ElseIf IsWord(t, "WITH") AndAlso nxt IsNot Nothing AndAlso nxt.Text = "(" Then
                            i = SkipGroup(toks, i + 1) : Continue While
                        ElseIf (IsWord(t, "ON") OrElse IsWord(t, "TEXTIMAGE_ON")) AndAlso nxt IsNot Nothing AndAlso nxt.Kind = TokKind.Word AndAlso nxt.Text.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase) Then
                            i += 2 : Continue While
                        ElseIf IsWord(t, "CONSTRAINT") AndAlso createTable AndAlso prev IsNot Nothing AndAlso prev.Text <> "," AndAlso prev.Text <> "(" Then
                            out.Append(",")
                        ElseIf t.Bracketed OrElse Not TypeMap.ContainsKey(t.Text) Then
                            If Char.IsLetter(t.Text(0)) OrElse t.Text(0) = "_"c Then st.DdlNames.Add(t.Text)
                        End If
                    End If
            End Select
            out.Append(t.Pre).Append(text)
            prev = t
            i += 1
        End While
        If limit IsNot Nothing Then out.Append(" LIMIT ").Append(limit)
        st.Insert = IsWord(first, "INSERT")
        If st.Insert Then out.Append(" RETURNING *")
        st.Sql = out.ToString()
        Return st
    End Function

#End Region

End Module
