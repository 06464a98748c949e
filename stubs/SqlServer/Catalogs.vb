' Stand-in for Microsoft SQL Server, used only by this program's tests and local runs (not a real server).
' Catalogs kept as SQLite files, the few T-SQL translations the program needs, and SQL Server typing.

Public Enum Kind
    Int
    BigInt
    Bit
    DateTime
    Money
    Dec
    Float
    NVarChar
End Enum

Public Class ResultSet
    Public Names As New List(Of String)
    Public Kinds As New List(Of Kind)
    Public Precisions As New List(Of Integer)
    Public Scales As New List(Of Integer)
    Public Rows As New List(Of Object())
    Public Count As Integer
    Public IsQuery As Boolean
End Class

Public Module Catalogs
    Public ScriptsDir As String
    Public DataDir As String
    Private ReadOnly CreateLock As New Object
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly DateFormats As String() = {
        "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.FFF", "yyyyMMdd HH:mm", "yyyyMMdd",
        "d/M/yyyy H:mm:ss", "d/M/yyyy H:mm:ss.FFF", "d/M/yyyy H:mm", "d/M/yyyy",
        "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFF", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
        "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFF"}

    ' The script <scripts>/<catalog>.sql (name compared without case), or Nothing.
    Public Function FindScript(catalog As String) As String
        If String.IsNullOrEmpty(catalog) Then Return Nothing
        For Each f In Directory.GetFiles(ScriptsDir, "*.sql")
            If String.Equals(Path.GetFileNameWithoutExtension(f), catalog, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function

    ' The catalog's SQLite file, created from its script on first use.
    Public Function EnsureCatalog(script As String) As String
        Dim file = Path.Combine(DataDir, Path.GetFileNameWithoutExtension(script) & ".db")
        SyncLock CreateLock
            If Not IO.File.Exists(file) Then
                Dim tmp = file & ".new"
                IO.File.Delete(tmp)
                Using cn = OpenSqlite(tmp)
                    Exec(cn, "PRAGMA journal_mode=WAL")
                    For Each part In Regex.Split(IO.File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        For Each stmt In SplitStatements(part)
                            Exec(cn, TranslateDdl(stmt))
                        Next
                    Next
                    AddConversionTriggers(cn)
                End Using
                IO.File.Move(tmp, file)
            End If
        End SyncLock
        Return file
    End Function

    Public Function OpenSqlite(file As String) As SqliteConnection
        Dim cs As New SqliteConnectionStringBuilder With {.DataSource = file, .Pooling = False}
        Dim cn As New SqliteConnection(cs.ToString())
        cn.Open()
        cn.CreateFunction(Of String, Object, Object)("sqlsrv_conv", AddressOf ToColumn, True)
        Exec(cn, "PRAGMA busy_timeout=60000")
        Return cn
    End Function

    Public Sub Exec(cn As SqliteConnection, sql As String, ParamArray args As Object())
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            cmd.CommandTimeout = 60
            For i = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' SQL Server column definitions in SQLite terms: IDENTITY keys auto-number, text compares without case,
    ' decimal(p,s) keeps its precision and scale in the declared type name (decimal_p_s).
    Private Function TranslateDdl(sql As String) As String
        Const O = RegexOptions.IgnoreCase
        sql = Regex.Replace(sql, "\b(big|small|tiny)?int\s+(NOT\s+NULL\s+)?IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY", O)
        sql = Regex.Replace(sql, "\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "", O)
        ' Precision and scale survive only in the type name and matter only on reads. The "num"
        ' write conversion returns numbers unchanged, so this stub stores 2.345 in a decimal with
        ' scale 2 as given and never reports overflow. SQL Server instead rounds to the scale on
        ' write and fails when a value exceeds the precision.
        sql = Regex.Replace(sql, "(?<=[\w\]""]\s+)(decimal|numeric)\s*\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\)",
                            Function(m) m.Groups(1).Value & "_" & m.Groups(2).Value & "_" & If(m.Groups(3).Success, m.Groups(3).Value, "0"), O)
        ' Declared lengths stay only in the type name, and SQLite does not enforce them. Text
        ' longer than its column is stored whole in this stub, whereas SQL Server rejects it with
        ' a truncation error.
        sql = Regex.Replace(sql, "(?<=[\w\]""]\s+)(n?(?:var)?char|n?text)\b(\s*\(\s*(?:\d+|max)\s*\))?",
                            Function(m) m.Groups(1).Value & If(m.Groups(2).Value.ToLower().Contains("max"), "", m.Groups(2).Value) & " COLLATE NOCASE", O)
        Return Regex.Replace(sql, "(?<![\w.\]])\[?dbo\]?\.", "", O)
    End Function

    ' Conversion kind used by the write triggers and by reads: bit, int, num, datetime, or Nothing.
    Private Function ConvKind(decl As String) As String
        Dim k = KindOfDecl(decl)
        If Not k.HasValue Then Return If(decl.ToLowerInvariant() = "integer", "int", Nothing)
        Select Case k.Value
            Case Kind.Int, Kind.BigInt : Return "int"
            Case Kind.Bit : Return "bit"
            Case Kind.DateTime : Return "datetime"
            Case Kind.NVarChar : Return Nothing
            Case Else : Return "num"
        End Select
    End Function

    ' Every insert or update sets typed columns to sqlsrv_conv(kind, value), as SQL Server converts on write.
    Private Sub AddConversionTriggers(cn As SqliteConnection)
        Dim tables As New List(Of String)
        Using cmd = cn.CreateCommand()
            cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'"
            Using r = cmd.ExecuteReader()
                While r.Read() : tables.Add(r.GetString(0)) : End While
            End Using
        End Using
        For Each t In tables
            Dim sets As New List(Of String)
            Using cmd = cn.CreateCommand()
                cmd.CommandText = "SELECT name, type FROM pragma_table_info(@t)"
                cmd.Parameters.AddWithValue("@t", t)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim k = ConvKind(r.GetString(1))
                        If k IsNot Nothing Then sets.Add($"""{r.GetString(0)}"" = sqlsrv_conv('{k}', ""{r.GetString(0)}"")")
                    End While
                End Using
            End Using
            If sets.Count = 0 Then Continue For
            For Each ev In {"INSERT", "UPDATE"}
                Exec(cn, $"CREATE TRIGGER ""sqlsrv_{ev}_{t}"" AFTER {ev} ON ""{t}"" BEGIN UPDATE ""{t}"" SET {String.Join(", ", sets)} WHERE rowid = NEW.rowid; END")
            Next
        Next
    End Sub

    Public Function ParseDate(s As String, ByRef d As Date) As Boolean
        Return Date.TryParseExact(s.Trim(), DateFormats, Inv, DateTimeStyles.None, d)
    End Function

    ' The one stored form of a datetime, used for written values and DateTime parameters alike.
    Public Function DateText(d As Date) As String
        Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), Inv)
    End Function

    ' A value converted as SQL Server converts it into a column of the given kind; unconvertible text fails.
    Public Function ToColumn(kind As String, v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Dim s = TryCast(v, String)
        If kind = "datetime" Then
            Dim d As Date
            If s Is Nothing Then Return v
            If s.Trim() = "" Then Return "1900-01-01 00:00:00"
            If ParseDate(s, d) Then Return DateText(d)
            Throw New Exception("Conversion failed when converting date and/or time from character string.")
        End If
        If s IsNot Nothing Then
            s = s.Trim()
            Dim l As Long, n As Double
            ' Blank text becomes 0 for every kind except datetime, decimal columns included. SQL
            ' Server fails when converting an empty string to numeric.
            If s = "" Then
                v = 0L
            ElseIf kind = "bit" AndAlso s.Equals("true", StringComparison.OrdinalIgnoreCase) Then
                v = 1L
            ElseIf kind = "bit" AndAlso s.Equals("false", StringComparison.OrdinalIgnoreCase) Then
                v = 0L
            ElseIf Long.TryParse(s, NumberStyles.Integer, Inv, l) Then
                v = l
            ElseIf Double.TryParse(s, NumberStyles.Float, Inv, n) Then
                v = n
            Else
                Throw New Exception($"Conversion failed when converting the varchar value '{s}' to data type {If(kind = "num", "numeric", kind)}.")
            End If
        End If
        If TypeOf v Is Byte() Then Return v
        Select Case kind
            Case "bit" : Return If(CDbl(v) <> 0, 1L, 0L)
            Case "int" : Return If(TypeOf v Is Double, CLng(Math.Truncate(CDbl(v))), v)
            Case Else : Return v
        End Select
    End Function

    ' Kind of a declared column type, or Nothing when the values must decide.
    Public Function KindOfDecl(decl As String) As Kind?
        Dim d = If(decl, "").ToLowerInvariant()
        If d.StartsWith("decimal") OrElse d.StartsWith("numeric") Then Return Kind.Dec
        Select Case d
            Case "int", "smallint", "tinyint" : Return Kind.Int
            Case "bigint" : Return Kind.BigInt
            Case "bit" : Return Kind.Bit
            Case "datetime", "smalldatetime", "date", "datetime2" : Return Kind.DateTime
            Case "money", "smallmoney" : Return Kind.Money
            Case "float", "real", "double" : Return Kind.Float
            Case "char", "varchar", "nvarchar", "nchar", "text", "ntext" : Return Kind.NVarChar
        End Select
        Return Nothing
    End Function

    ' Splits a batch at ';' and before top-level DELETE/UPDATE/INSERT (outside quotes and parentheses).
    Public Function SplitStatements(sql As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim start = 0, depth = 0, i = 0
        Dim add = Sub(e As Integer)
                      Dim p = sql.Substring(start, e - start)
                      If p.Trim() <> "" Then parts.Add(p)
                      start = e
                  End Sub
        While i < sql.Length
            Dim c = sql(i)
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                i = sql.IndexOf(If(c = "["c, "]"c, c), i + 1)
                If i < 0 Then i = sql.Length
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                i = sql.IndexOf(ControlChars.Lf, i)
                If i < 0 Then i = sql.Length
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                depth -= 1
            ElseIf c = ";"c AndAlso depth = 0 Then
                add(i)
                start = i + 1
            ElseIf Char.IsLetter(c) AndAlso (i = 0 OrElse Not IsWordChar(sql(i - 1))) Then
                Dim e = i
                While e < sql.Length AndAlso IsWordChar(sql(e)) : e += 1 : End While
                Dim w = sql.Substring(i, e - i).ToUpperInvariant()
                If depth = 0 AndAlso (w = "DELETE" OrElse w = "UPDATE" OrElse w = "INSERT") Then add(i)
                i = e - 1
            End If
            i += 1
        End While
        add(sql.Length)
        Return parts
    End Function

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c OrElse c = "."c
    End Function
End Module

' One client connection's catalog: its SQLite connection, the catalogs attached to it, and statement execution.
Public Class Session
    Implements IDisposable
    Public ReadOnly Catalog As String
    Private ReadOnly Db As SqliteConnection
    Private ReadOnly Attached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly ThreePart As New Regex("(?<![\w.\]])\[?([A-Za-z_]\w*)\]?\.(?:\[?dbo\]?)?\.\[?(\w+)\]?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly Dbo As New Regex("(?<![\w.\]])\[?dbo\]?\.", RegexOptions.IgnoreCase)

    Public Sub New(script As String)
        Catalog = Path.GetFileNameWithoutExtension(script)
        Db = OpenSqlite(EnsureCatalog(script))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db.Dispose()
    End Sub

    ' Schema name for another catalog, attached (and created) on first use; Nothing for the current one.
    Private Function AttachCatalog(name As String) As String
        Dim script = FindScript(name)
        If script Is Nothing Then Throw New Exception($"Database '{name}' does not exist. Make sure that the name is entered correctly.")
        Dim canon = Path.GetFileNameWithoutExtension(script)
        If canon.Equals(Catalog, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        If Not Attached.Contains(canon) Then
            Exec(Db, $"ATTACH DATABASE @p0 AS ""{canon}""", EnsureCatalog(script))
            Attached.Add(canon)
        End If
        Return canon
    End Function

    Private Function Translate(stmt As String) As String
        Dim pieces = Regex.Split(stmt, "('[^']*')")
        For i = 0 To pieces.Length - 1 Step 2
            pieces(i) = ThreePart.Replace(pieces(i), Function(m)
                                                          Dim schema = AttachCatalog(m.Groups(1).Value)
                                                          Return If(schema Is Nothing, "", """" & schema & """.") & m.Groups(2).Value
                                                      End Function)
            pieces(i) = Dbo.Replace(pieces(i), "")
        Next
        Return Regex.Replace(String.Concat(pieces), "^\s*DELETE\s+(?!FROM\b)", "DELETE FROM ", RegexOptions.IgnoreCase)
    End Function

    ' Runs a batch statement by statement; the first failure throws.
    Public Function Execute(sql As String, pars As List(Of KeyValuePair(Of String, Object))) As List(Of ResultSet)
        Dim results As New List(Of ResultSet)
        For Each stmt In SplitStatements(sql)
            Using cmd = Db.CreateCommand()
                cmd.CommandText = Translate(stmt)
                cmd.CommandTimeout = 60
                If pars IsNot Nothing Then
                    For Each p In pars
                        cmd.Parameters.AddWithValue(If(p.Key.StartsWith("@"), p.Key, "@" & p.Key), p.Value)
                    Next
                End If
                Dim rs As New ResultSet
                Using r = cmd.ExecuteReader()
                    If r.FieldCount > 0 Then
                        rs.IsQuery = True
                        Dim decls(r.FieldCount - 1) As String
                        For c = 0 To r.FieldCount - 1
                            rs.Names.Add(r.GetName(c))
                            Try
                                decls(c) = r.GetDataTypeName(c)
                            Catch
                                decls(c) = ""
                            End Try
                        Next
                        While r.Read()
                            Dim row(r.FieldCount - 1) As Object
                            r.GetValues(row)
                            rs.Rows.Add(row)
                        End While
                        For c = 0 To decls.Length - 1
                            TypeColumn(rs, c, decls(c))
                        Next
                        rs.Count = rs.Rows.Count
                    Else
                        rs.Count = Math.Max(0, r.RecordsAffected)
                    End If
                End Using
                results.Add(rs)
            End Using
        Next
        Return results
    End Function

    ' Chooses the SQL Server type of column c and converts its values to the matching .NET type.
    Private Shared Sub TypeColumn(rs As ResultSet, c As Integer, decl As String)
        Dim k = KindOfDecl(decl)
        Dim p = 0, s = 0
        If k = Kind.Dec Then
            Dim m = Regex.Match(decl, "_(\d+)_(\d+)$")
            p = If(m.Success, CInt(m.Groups(1).Value), 18)
            s = If(m.Success, CInt(m.Groups(2).Value), 0)
        End If
        If Not k.HasValue Then
            Dim anyStr = False, anyReal = False, anyBig = False, anyInt = False
            For Each row In rs.Rows
                Dim v = row(c)
                If TypeOf v Is String OrElse TypeOf v Is Byte() Then anyStr = True
                If TypeOf v Is Double Then anyReal = True
                If TypeOf v Is Long Then
                    anyInt = True
                    If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then anyBig = True
                End If
            Next
            k = If(anyStr, Kind.NVarChar, If(anyReal, Kind.Float, If(anyBig, Kind.BigInt,
                If(anyInt OrElse decl.ToLowerInvariant() = "integer", Kind.Int, Kind.NVarChar))))
        End If
        rs.Kinds.Add(k.Value) : rs.Precisions.Add(p) : rs.Scales.Add(s)
        Dim inv = CultureInfo.InvariantCulture
        For Each row In rs.Rows
            Dim v = row(c)
            If TypeOf v Is DBNull Then Continue For
            Select Case k.Value
                Case Kind.Int : v = Convert.ToInt32(ToColumn("int", v), inv)
                Case Kind.BigInt : v = Convert.ToInt64(ToColumn("int", v), inv)
                Case Kind.Bit : v = Convert.ToInt64(ToColumn("bit", v), inv) <> 0
                ' Math.Round without a MidpointRounding rounds halves to even, so a stored 2.345
                ' read from a decimal with scale 2 gives 2.34. SQL Server rounds half away from
                ' zero and would have stored 2.35.
                Case Kind.Money, Kind.Dec : v = Math.Round(Convert.ToDecimal(ToColumn("num", v), inv), If(k.Value = Kind.Money, 4, s))
                Case Kind.Float : v = Convert.ToDouble(ToColumn("num", v), inv)
                Case Kind.NVarChar : v = If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), Convert.ToString(v, inv))
                Case Kind.DateTime : v = Date.ParseExact(CStr(ToColumn("datetime", v)), {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"}, inv, DateTimeStyles.None)
            End Select
            row(c) = v
        Next
    End Sub
End Class
