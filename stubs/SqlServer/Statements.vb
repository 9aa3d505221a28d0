' SQL Server stand-in: the statements obdaTo sends, each carried over to PostgreSQL on the session's
' own connection. Catalog queries (sp_columns, sys.*, sysindexes) read PostgreSQL's catalog; DDL is
' rewritten with SQL Server's types mapped to PostgreSQL's; a trigger becomes a statement trigger whose
' transition table is named "deleted". Any other statement is refused with an error.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Npgsql

Public Class Statements
    Implements IDisposable

    Private Const DefaultSchema = "dbo"
    Private Const Table = "(?<tbl>\[[^\]]+\]\.\[[^\]]+\])"
    Private Const Literal = "'(?<{0}>(?:[^']|'')*)'"
    Private Const Options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    Private ReadOnly pg As NpgsqlConnection
    Private ReadOnly handlers As New List(Of (Pattern As Regex, Handler As Func(Of Match, DataTable)))

    ' HOST_NAME() is the workstation that LOGIN7 named (the session's application_name), HOST_ID() its process id.
    Private Shared ReadOnly Functions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"GETDATE", "LOCALTIMESTAMP"}, {"HOST_NAME", "current_setting('application_name')"},
        {"HOST_ID", "current_setting('tds.host_id', true)"}, {"NEWID", "gen_random_uuid()"}}

    Public Sub New(host As String, port As Integer, user As String, password As String, database As String,
                   workstation As String, clientPid As Integer)
        Dim builder As New NpgsqlConnectionStringBuilder With {
            .Host = host, .Port = port, .Username = user, .Password = password, .Database = database,
            .ApplicationName = workstation, .Options = $"-c tds.host_id={clientPid}", .Pooling = False}
        pg = New NpgsqlConnection(builder.ConnectionString)
        pg.Open()

        ' The result built here holds only six of the columns that SQL Server's sp_columns
        ' returns.
        Add("^sp_columns\s+@table_name\s*=\s*" & String.Format(Literal, "t") &
            "\s*(?:,\s*@table_owner\s*=\s*" & String.Format(Literal, "o") & ")?$", AddressOf SpColumns)
        ' Any batch containing this FROM clause gets the same list of every user table, because
        ' the handler ignores the rest of the query, unlike SQL Server, which applies its filters
        ' and select list.
        Add("\bfrom\s+sys\.all_objects\b", AddressOf UserTables)
        ' sys.schemas and sys.triggers give only a name column here, while SQL Server's views have
        ' many more columns.
        Add("^select\s+\*\s+from\s+sys\.schemas$", Function(m) Query(
            "select nspname::text as name from pg_namespace" &
            " where nspname not like 'pg\_%' and nspname <> 'information_schema' order by 1"))
        Add("^select\s+\*\s+from\s+sys\.triggers$", Function(m) Query(
            "select tgname::text as name from pg_trigger where not tgisinternal order by 1"))
        Add("^select\s+rows\s+as\s+(?<a>\S+)\s+from\s+sysindexes\b.*\bwhere\s+o\.name\s*=\s*" &
            String.Format(Literal, "t") & "$", AddressOf RowCount)
        Add("^create\s+table\s+" & Table & "\s*\((?<cols>.*)\)(?:\s*on\s+\[primary\])?$", AddressOf CreateTable)
        Add("^alter\s+table\s+" & Table & "\s+add\s+constraint\s+(?<c>\S+)\s+primary\s+key\s+(?:nonclustered\s+|clustered\s+)?" &
            "\((?<cols>[^)]*)\)\s*(?:with\s+fillfactor\s*=\s*(?<ff>\d+))?\s*(?:on\s+\[primary\])?$", Function(m) Run(
            $"ALTER TABLE {Quote(m.Groups("tbl").Value)} ADD CONSTRAINT {Ident(m.Groups("c").Value)}" &
            $" PRIMARY KEY ({ColumnList(m.Groups("cols").Value)})" &
            If(m.Groups("ff").Success, $" WITH (fillfactor = {m.Groups("ff").Value})", "")))
        Add("^alter\s+table\s+" & Table & "\s+add\s+(?<col>\[.*)$", AddressOf AddColumn)
        Add("^alter\s+table\s+" & Table & "\s+alter\s+column\s+(?<col>\[.*)$", AddressOf AlterColumn)
        Add("^create\s+(?:nonclustered\s+|clustered\s+)?index\s+\[(?<i>[^\]]+)\]\s+on\s+" & Table &
            "\s*\((?<cols>[^)]*)\)\s*(?:on\s+\[primary\])?$", Function(m) Run(
            $"CREATE INDEX {Ident(m.Groups("i").Value)} ON {Quote(m.Groups("tbl").Value)} ({ColumnList(m.Groups("cols").Value)})"))
        Add("^drop\s+table\s+" & Table & "$", Function(m) Run($"DROP TABLE {Quote(m.Groups("tbl").Value)}"))
        Add("^create\s+trigger\s+(?:\[(?<s>[^\]]+)\]\.)?\[(?<n>[^\]]+)\]\s+on\s+" & Table &
            "\s+after\s+(?<ev>update|delete)\s+as\s+(?<body>.+)$", AddressOf CreateTrigger)
        Add("^drop\s+trigger\s+(?:\[(?<s>[^\]]+)\]\.)?\[(?<n>[^\]]+)\]$", AddressOf DropTrigger)
        Add("^(?<op>enable|disable)\s+trigger\s+(?:\[(?<s>[^\]]+)\]\.)?\[(?<n>[^\]]+)\]\s+on\s+" & Table & "$",
            Function(m) Run($"ALTER TABLE {Quote(m.Groups("tbl").Value)} {m.Groups("op").Value.ToUpperInvariant()} TRIGGER {Ident(m.Groups("n").Value)}"))
    End Sub

    Private Sub Add(pattern As String, handler As Func(Of Match, DataTable))
        handlers.Add((New Regex(pattern, Options), handler))
    End Sub

    ''' <summary>A result set, or Nothing for a statement that returns none.</summary>
    Public Function Execute(sql As String) As DataTable
        ' The first registered pattern that matches the trimmed batch handles it, and any other
        ' statement is refused, unlike SQL Server, which runs any valid T-SQL.
        For Each entry In handlers
            Dim m = entry.Pattern.Match(sql.Trim())
            If m.Success Then Return entry.Handler(m)
        Next
        Throw New NotSupportedException($"The SQL Server stand-in does not know this statement: {sql.Trim()}")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        pg.Dispose()
    End Sub

    ' ---- PostgreSQL access ----

    Private Function Command(sql As String, ParamArray values As String()) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, pg)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("p" & i, values(i))
        Next
        Return cmd
    End Function

    Private Function Query(sql As String, ParamArray values As String()) As DataTable
        Dim result As New DataTable()
        Using reader = Command(sql, values).ExecuteReader()
            result.Load(reader)
        End Using
        Return result
    End Function

    ' Several PostgreSQL statements for one SQL Server statement: all or none.
    Private Function Run(ParamArray sqls As String()) As DataTable
        Using tx = pg.BeginTransaction()
            For Each sql In sqls
                Dim cmd = Command(sql)
                cmd.Transaction = tx
                cmd.ExecuteNonQuery()
            Next
            tx.Commit()
        End Using
        Return Nothing
    End Function

    ' ---- names and expressions ----

    Private Shared Function Ident(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Private Shared Function Unquote(text As String) As String
        Return text.Replace("''", "'")
    End Function

    ' [schema].[table] -> "schema"."table"
    Private Shared Function Quote(bracketed As String) As String
        Return Regex.Replace(bracketed, "\[([^\]]*)\]", Function(m) Ident(m.Groups(1).Value))
    End Function

    ' Key and index columns, bracketed or bare, each with an optional ASC / DESC.
    Private Shared Function ColumnList(columns As String) As String
        Return String.Join(", ", columns.Split(","c).Select(Function(item)
            Dim m = Regex.Match(item.Trim(), "^(?:\[(?<n>[^\]]+)\]|(?<n>\S+))(?<dir>\s+(?:asc|desc))?$", Options)
            Return Ident(m.Groups("n").Value) & m.Groups("dir").Value
        End Function))
    End Function

    ' Brackets become double quotes and the four T-SQL functions PostgreSQL's; string literals stay.
    Private Shared Function Translate(text As String) As String
        Return Regex.Replace(text, "'(?:[^']|'')*'|\[(?<id>[^\]]*)\]|\b(?<fn>GETDATE|HOST_NAME|HOST_ID|NEWID)\s*\(\s*\)",
            Function(m) If(m.Groups("id").Success, Ident(m.Groups("id").Value),
                           If(m.Groups("fn").Success, Functions(m.Groups("fn").Value), m.Value)), Options)
    End Function

    Private Shared Function PgType(name As String, size As String) As String
        Select Case name.ToLowerInvariant()
            Case "int" : Return "integer"
            Case "bigint", "smallint", "real", "money", "smallmoney", "text"
                If size <> "" Then Throw New NotSupportedException($"Cannot specify a column width on data type {name}.")
                Return name.ToLowerInvariant()
            Case "bit" : Return "boolean"
            Case "varchar", "nvarchar" : Return $"varchar({size})"
            Case "char" : Return $"char({size})"
            Case "ntext" : Return "text"
            Case "decimal" : Return $"numeric({size})"
            Case "datetime" : Return "timestamp(3)"
            Case "uniqueidentifier" : Return "uuid"
            Case "image" : Return "bytea"
            ' Any width given with float is ignored and double precision results, while SQL Server
            ' maps float(1) to float(24) to real.
            Case "float" : Return "double precision"
        End Select
        ' Types outside this list, such as tinyint, date or nchar, are refused here, though SQL
        ' Server accepts them.
        Throw New NotSupportedException($"Column, parameter, or variable: cannot find data type {name}.")
    End Function

    Private Structure ColumnDef
        Dim Name As String
        Dim Type As String
        Dim Constraints As String     'identity and NULL / NOT NULL
        Dim DefaultValue As String    'Nothing when the column has none
    End Structure

    ' [name] [type] (size) [IDENTITY(seed,step)] [NULL | NOT NULL] [DEFAULT expression]
    Private Shared Function ParseColumn(text As String) As ColumnDef
        Dim m = Regex.Match(text.Trim(), "^\[(?<n>[^\]]+)\]\s*\[(?<t>[^\]]+)\]\s*(?:\((?<sz>[^)]*)\))?\s*(?<rest>.*)$", Options)
        If Not m.Success Then Throw New NotSupportedException($"Incorrect column definition near '{text.Trim()}'.")
        Dim rest = m.Groups("rest").Value
        Dim column As New ColumnDef With {.Name = Ident(m.Groups("n").Value), .Type = PgType(m.Groups("t").Value, m.Groups("sz").Value)}
        Dim identity = Regex.Match(rest, "\bidentity\s*(?:\(\s*(?<seed>-?\d+)\s*,\s*(?<inc>-?\d+)\s*\))?", Options)
        If identity.Success Then
            column.Constraints = " GENERATED BY DEFAULT AS IDENTITY" &
                If(identity.Groups("seed").Success, $" (START WITH {identity.Groups("seed").Value} INCREMENT BY {identity.Groups("inc").Value})", "")
        End If
        Dim defaultValue = Regex.Match(rest, "\bdefault\s+(?<d>.+)$", Options)
        If defaultValue.Success Then
            column.DefaultValue = Translate(defaultValue.Groups("d").Value)
            rest = rest.Substring(0, defaultValue.Index)
        End If
        If Regex.IsMatch(rest, "\bnot\s+null\b", Options) Then
            column.Constraints &= " NOT NULL"
        ElseIf Regex.IsMatch(rest, "\bnull\b", Options) Then
            column.Constraints &= " NULL"
        End If
        Return column
    End Function

    ' Splits at commas outside parentheses: "(10,2)" and "IDENTITY(1,1)" stay whole.
    Private Shared Function SplitColumns(text As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim depth = 0, start = 0
        For i = 0 To text.Length - 1
            Select Case text(i)
                Case "("c : depth += 1
                Case ")"c : depth -= 1
                Case ","c
                    If depth = 0 Then
                        parts.Add(text.Substring(start, i - start))
                        start = i + 1
                    End If
            End Select
        Next
        parts.Add(text.Substring(start))
        Return parts
    End Function

    ' ---- statements ----

    Private Function CreateTable(m As Match) As DataTable
        Dim columns = SplitColumns(m.Groups("cols").Value).Select(Function(text)
            Dim column = ParseColumn(text)
            Return column.Name & " " & column.Type & column.Constraints &
                If(column.DefaultValue Is Nothing, "", " DEFAULT " & column.DefaultValue)
        End Function)
        Return Run($"CREATE TABLE {Quote(m.Groups("tbl").Value)} ({String.Join(", ", columns)})")
    End Function

    ' As in SQL Server, rows already in the table keep NULL: the default is set after the column is added.
    Private Function AddColumn(m As Match) As DataTable
        Dim table = Quote(m.Groups("tbl").Value)
        Dim column = ParseColumn(m.Groups("col").Value)
        Dim add = $"ALTER TABLE {table} ADD COLUMN {column.Name} {column.Type}{column.Constraints}"
        If column.DefaultValue Is Nothing Then Return Run(add)
        ' With NOT NULL and a default, the column is added before the default exists, so a table
        ' that already has rows rejects it, while SQL Server fills those rows with the default.
        Return Run(add, $"ALTER TABLE {table} ALTER COLUMN {column.Name} SET DEFAULT {column.DefaultValue}")
    End Function

    Private Function AlterColumn(m As Match) As DataTable
        Dim column = ParseColumn(m.Groups("col").Value)
        ' Nullability, identity and default in the column text are dropped here, while SQL
        ' Server's ALTER COLUMN applies the NULL or NOT NULL given.
        Return Run($"ALTER TABLE {Quote(m.Groups("tbl").Value)} ALTER COLUMN {column.Name} TYPE {column.Type} USING {column.Name}::{column.Type}")
    End Function

    ' The trigger's function takes the trigger's name in its schema, so trigger names stay unique per
    ' schema as in SQL Server.
    Private Function CreateTrigger(m As Match) As DataTable
        Dim table = Quote(m.Groups("tbl").Value)
        Dim schema = If(m.Groups("s").Success, m.Groups("s").Value, DefaultSchema)
        Dim name = Ident(m.Groups("n").Value)
        Dim body = Translate(m.Groups("body").Value).Trim().TrimEnd(";"c)
        ' Only the old rows are exposed, as deleted; SQL Server also gives a trigger an inserted
        ' table, which has no counterpart here, and other T-SQL in the body passes to PL/pgSQL
        ' untranslated.
        Return Run($"CREATE FUNCTION {Ident(schema)}.{name}() RETURNS trigger LANGUAGE plpgsql AS $tds$ BEGIN {body}; RETURN NULL; END $tds$",
                   $"CREATE TRIGGER {name} AFTER {m.Groups("ev").Value.ToUpperInvariant()} ON {table}" &
                   $" REFERENCING OLD TABLE AS deleted FOR EACH STATEMENT EXECUTE FUNCTION {Ident(schema)}.{name}()")
    End Function

    Private Function DropTrigger(m As Match) As DataTable
        Dim schema = If(m.Groups("s").Success, m.Groups("s").Value, DefaultSchema)
        Dim name = m.Groups("n").Value
        Dim tables = Query("select quote_ident(n.nspname) || '.' || quote_ident(c.relname) from pg_trigger t" &
                           " join pg_class c on c.oid = t.tgrelid join pg_namespace n on n.oid = c.relnamespace" &
                           " where not t.tgisinternal and t.tgname = @p0 and n.nspname = @p1", name, schema)
        If tables.Rows.Count = 0 Then
            Throw New InvalidOperationException($"Cannot drop the trigger '{schema}.{name}', because it does not exist or you do not have permission.")
        End If
        Return Run($"DROP TRIGGER {Ident(name)} ON {tables.Rows(0)(0)}", $"DROP FUNCTION IF EXISTS {Ident(schema)}.{Ident(name)}()")
    End Function

    Private Function UserTables(m As Match) As DataTable
        Return Query("select c.relname::text as ""TABLE_NAME"", n.nspname::text as ""TABLE_OWNER"", 'USER_TABLE' as ""TABLE_TYPE""" &
                     " from pg_class c join pg_namespace n on n.oid = c.relnamespace" &
                     " where c.relkind = 'r' and n.nspname not like 'pg\_%' and n.nspname <> 'information_schema'" &
                     " order by lower(n.nspname), lower(c.relname)")
    End Function

    ' The row count of each table of that name, whatever its schema.
    Private Function RowCount(m As Match) As DataTable
        Dim result As New DataTable()
        result.Columns.Add(m.Groups("a").Value, GetType(Long))
        Dim tables = Query("select quote_ident(n.nspname) || '.' || quote_ident(c.relname) from pg_class c" &
                           " join pg_namespace n on n.oid = c.relnamespace where c.relkind = 'r' and c.relname = @p0" &
                           " order by lower(n.nspname)", Unquote(m.Groups("t").Value))
        For Each table As DataRow In tables.Rows
            ' Each table is counted with a full count(*), while SQL Server's sysindexes reads a
            ' stored figure without scanning.
            result.Rows.Add(Command($"select count(*) from {table(0)}").ExecuteScalar())
        Next
        Return result
    End Function

    ' One row per column, with SQL Server's type name and ODBC type code.
    Private Function SpColumns(m As Match) As DataTable
        Dim columns = Query("select column_name::text, coalesce(domain_name, data_type)::text as data_type, character_maximum_length, numeric_precision," &
                            " numeric_scale, is_nullable::text, is_identity::text from information_schema.columns" &
                            " where table_name = @p0 and (table_schema = @p1 or @p1 = '')" &
                            " order by table_schema, ordinal_position",
                            Unquote(m.Groups("t").Value), Unquote(m.Groups("o").Value))
        Dim result As New DataTable()
        For Each name In {"COLUMN_NAME", "DATA_TYPE", "TYPE_NAME", "PRECISION", "SCALE", "NULLABLE"}
            result.Columns.Add(name, If(name = "COLUMN_NAME" OrElse name = "TYPE_NAME", GetType(String), GetType(Integer)))
        Next
        For Each column As DataRow In columns.Rows
            Dim typeName As String, code As Integer, precision As Object = DBNull.Value, scale As Object = DBNull.Value
            Select Case column("data_type").ToString()
                Case "integer" : typeName = "int" : code = 4 : precision = 10 : scale = 0
                Case "bigint" : typeName = "bigint" : code = -5 : precision = 19 : scale = 0
                Case "smallint" : typeName = "smallint" : code = 5 : precision = 5 : scale = 0
                Case "character varying" : typeName = "varchar" : code = 12 : precision = column("character_maximum_length")
                Case "character" : typeName = "char" : code = 1 : precision = column("character_maximum_length")
                Case "text" : typeName = "text" : code = -1 : precision = Integer.MaxValue
                Case "numeric" : typeName = "decimal" : code = 3 : precision = column("numeric_precision") : scale = column("numeric_scale")
                Case "money" : typeName = "money" : code = 3 : precision = 19 : scale = 4
                Case "smallmoney" : typeName = "smallmoney" : code = 3 : precision = 10 : scale = 4
                Case "timestamp without time zone" : typeName = "datetime" : code = 11 : precision = 23 : scale = 3
                Case "boolean" : typeName = "bit" : code = -7 : precision = 1 : scale = 0
                Case "uuid" : typeName = "uniqueidentifier" : code = -11 : precision = 36
                Case "bytea" : typeName = "image" : code = -4 : precision = Integer.MaxValue
                Case "double precision" : typeName = "float" : code = 6 : precision = 15
                Case "real" : typeName = "real" : code = 7 : precision = 7
                Case Else : typeName = column("data_type").ToString() : code = 0
            End Select
            If column("is_identity").ToString() = "YES" Then typeName &= " identity"
            result.Rows.Add(column("column_name"), code, typeName, precision, scale,
                            If(column("is_nullable").ToString() = "YES", 1, 0))
        Next
        Return result
    End Function

End Class
