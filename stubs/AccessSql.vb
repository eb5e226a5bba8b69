' Stand-in for the Access (JET/ACE) SQL dialect, used by the OleDb stand-in (OleDb.vb) over SQLite.
' Translate rewrites what the code's JET branches send, rule by rule, not through a parser:
' [names], "text" and 'text', #date# literals, {guid {...}} and {...} GUID literals, & and + joins (text or numbers), + and - with dates, TOP n,
' DISTINCTROW, True/False (Access stores Yes as -1), Mod, Sum (a Double), DELETE * FROM (or a field list), DELETE T WHERE, UPDATE ... INNER, LEFT or RIGHT JOIN
' (tables with aliases, joins in brackets),
' DSum in an UPDATE,
' UPDATE T SET T.x = ... (and UPDATE T AS A SET A.x = ...), SELECT ... INTO T FROM, ALTER COLUMN ... DEFAULT,
' @@IDENTITY, @name and ? parameters, and calls of Access functions, which run as the SQLite
' function acc('NAME', args...).
' Values keep one text form in the file, so text compares match: dates 'yyyy-MM-dd HH:mm:ss', GUIDs
' '{UPPER-CASE}'.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module AccessSql

    Friend ReadOnly US As CultureInfo = CultureInfo.GetCultureInfo("en-US")
    Friend Const DateForm As String = "yyyy-MM-dd HH:mm:ss"
    Private ReadOnly GuidText As New Regex("^\{?([0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12})\}?$")
    ' A GUID that a column without a GUID type hands back as its '{...}' text keeps its braces when
    ' the code puts it in a {guid {...}} literal (Access hands back a Guid, written without them).
    Private ReadOnly GuidLiteral As New Regex("^\{(?:guid\s*\{\{?([0-9a-fA-F-]{36})\}?\}\s*|([0-9a-fA-F-]{36}))\}", RegexOptions.IgnoreCase)
    Private ReadOnly DeleteNoFrom As New Regex("^(\w+|\[[^\]]+\])\s*(WHERE\b|;|$)", RegexOptions.IgnoreCase)
    Private ReadOnly DeleteList As New Regex("^[\w\[\]\.\*]+(?:\s*,\s*[\w\[\]\.\*]+)*\s*(?=FROM\b)", RegexOptions.IgnoreCase)
    Private ReadOnly Functions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "IIF", "ISNULL", "NZ", "FORMAT", "DATEADD", "DATEDIFF", "DATEPART", "DATEVALUE", "DATESERIAL",
        "YEAR", "MONTH", "DAY", "WEEKDAY", "HOUR", "MINUTE", "SECOND", "NOW", "DATE", "LEFT", "RIGHT",
        "MID", "LEN", "UCASE", "LCASE", "INSTR", "STRCOMP", "CHR", "ASC", "SPACE", "VAL", "STR", "CSTR",
        "CINT", "CLNG", "CDBL", "CCUR", "CSNG", "CDATE", "CBOOL", "INT", "FIX", "SGN", "SWITCH", "GENGUID"}

    ''' <summary>One text form for a value bound to SQLite (parameters and function results).</summary>
    Friend Function ToStored(ByVal v As Object) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
        If TypeOf v Is Guid Then Return "{" & CType(v, Guid).ToString("D").ToUpperInvariant() & "}"
        If TypeOf v Is Date Then Return CDate(v).ToString(DateForm, CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), -1L, 0L)
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is String Then
            Dim m = GuidText.Match(CStr(v))
            If m.Success Then Return "{" & m.Groups(1).Value.ToUpperInvariant() & "}"
        End If
        Return v
    End Function

    Friend Function Translate(ByVal sql As String) As String
        sql = DSums(sql)
        Dim sb As New StringBuilder(sql.Length + 16)
        Dim limits As New Dictionary(Of Integer, String)
        Dim depth As Integer = 0, i As Integer = 0, n As Integer = sql.Length
        Dim lastWord As String = ""
        While i < n
            Dim c As Char = sql(i)
            If c = "'"c OrElse c = """"c Then
                Dim j = i + 1, text As New StringBuilder
                While j < n
                    If sql(j) = c Then
                        If j + 1 < n AndAlso sql(j + 1) = c Then text.Append(c) : j += 2 : Continue While
                        Exit While
                    End If
                    text.Append(sql(j)) : j += 1
                End While
                sb.Append("'").Append(CStr(ToStored(text.ToString())).Replace("'", "''")).Append("'")
                i = j + 1 : lastWord = "" : Continue While
            End If
            If c = "["c Then
                Dim j = sql.IndexOf("]"c, i)
                If j < 0 Then j = n
                sb.Append("""").Append(sql.Substring(i + 1, j - i - 1).Replace("""", """""")).Append("""")
                i = j + 1 : lastWord = "" : Continue While
            End If
            If c = "#"c Then
                Dim j = sql.IndexOf("#"c, i + 1)
                Dim d As Date
                If j > i AndAlso Date.TryParse(sql.Substring(i + 1, j - i - 1), US, DateTimeStyles.None, d) Then
                    sb.Append("'").Append(d.ToString(DateForm, CultureInfo.InvariantCulture)).Append("'")
                    i = j + 1 : lastWord = "" : Continue While
                End If
            End If
            If c = "{"c Then
                Dim m = GuidLiteral.Match(sql.Substring(i))
                If m.Success Then
                    sb.Append("'{").Append((m.Groups(1).Value & m.Groups(2).Value).ToUpperInvariant()).Append("}'")
                    i += m.Length : lastWord = "" : Continue While
                End If
            End If
            If c = "@"c Then
                If String.Compare(sql, i, "@@IDENTITY", 0, 10, StringComparison.OrdinalIgnoreCase) = 0 Then
                    sb.Append("last_insert_rowid()") : i += 10 : Continue While
                End If
                Dim j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c) : j += 1 : End While
                sb.Append("?") : i = j : lastWord = "" : Continue While
            End If
            If Char.IsLetter(c) OrElse c = "_"c Then
                Dim j = i
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c) : j += 1 : End While
                Dim word = sql.Substring(i, j - i), up = word.ToUpperInvariant()
                Dim k = j
                While k < n AndAlso Char.IsWhiteSpace(sql(k)) : k += 1 : End While
                Dim afterDot = sb.Length > 0 AndAlso sb(sb.Length - 1) = "."c
                If up = "TOP" AndAlso (lastWord = "SELECT" OrElse lastWord = "DISTINCT" OrElse lastWord = "ALL") Then
                    Dim e = k
                    While e < n AndAlso Char.IsDigit(sql(e)) : e += 1 : End While
                    If e > k Then
                        limits(depth) = " LIMIT " & sql.Substring(k, e - k)
                        i = e : Continue While
                    End If
                End If
                If up = "DELETE" Then
                    ' DELETE * FROM, DELETE t.* FROM, DELETE t.Field FROM: what Access names before FROM goes.
                    Dim m = DeleteList.Match(sql.Substring(k))
                    If m.Success Then sb.Append(word).Append(" ") : i = k + m.Length : lastWord = up : Continue While
                End If
                If up = "DELETE" AndAlso DeleteNoFrom.IsMatch(sql.Substring(k)) Then
                    sb.Append(word).Append(" FROM") : i = j : lastWord = "FROM" : Continue While
                End If
                If Not afterDot AndAlso k < n AndAlso sql(k) = "("c AndAlso up = "SUM" Then
                    ' Access sums numbers as a Double: SQLite's SUM of whole numbers is an integer,
                    ' which typed the column and rounded the later sums (2, then 1.5 read as 2).
                    sb.Append(word).Append("(0.0 + ") : depth += 1 : i = k + 1 : lastWord = "" : Continue While
                End If
                If Not afterDot AndAlso k < n AndAlso sql(k) = "("c AndAlso Functions.Contains(up) Then
                    ' Name(args) becomes acc('NAME', args); Name() becomes acc('NAME').
                    Dim e = k + 1
                    While e < n AndAlso Char.IsWhiteSpace(sql(e)) : e += 1 : End While
                    sb.Append("acc('").Append(up).Append("'")
                    If e < n AndAlso sql(e) <> ")"c Then sb.Append(", ")
                    depth += 1 : i = k + 1 : lastWord = "" : Continue While
                End If
                Select Case If(afterDot, "", up)
                    Case "TRUE" : sb.Append("-1")
                    Case "FALSE" : sb.Append("0")
                    Case "MOD" : sb.Append("%")
                    Case "DISTINCTROW" : sb.Append("DISTINCT") : up = "DISTINCT"
                    Case Else : sb.Append(word)
                End Select
                lastWord = up : i = j : Continue While
            End If
            If Char.IsDigit(c) Then
                Dim j = i
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                sb.Append(sql, i, j - i) : i = j : lastWord = "" : Continue While
            End If
            Select Case c
                Case "&"c : sb.Append(Amp)
                Case "+"c
                    ' + beside a text literal joins text in Access.
                    Dim k = i + 1
                    While k < n AndAlso Char.IsWhiteSpace(sql(k)) : k += 1 : End While
                    Dim joins = sb.ToString().TrimEnd().EndsWith("'") OrElse (k < n AndAlso (sql(k) = "'"c OrElse sql(k) = """"c))
                    sb.Append(If(joins, "||", Plus))
                Case "-"c : sb.Append(Minus)
                Case "("c : depth += 1 : sb.Append(c)
                Case ")"c
                    If limits.ContainsKey(depth) Then sb.Append(limits(depth)) : limits.Remove(depth)
                    depth -= 1 : sb.Append(c)
                Case ";"c
                    If limits.ContainsKey(0) Then sb.Append(limits(0)) : limits.Remove(0)
                    sb.Append(c)
                Case Else : sb.Append(c)
            End Select
            If Not Char.IsWhiteSpace(c) Then lastWord = ""
            i += 1
        End While
        If limits.ContainsKey(0) Then sb.Append(limits(0))
        Return BracedGuid.Replace(ColumnDefault(SelectInto(UnionMembers(UpdateFrom(JoinText(PlusText(sb.ToString())))))), "('{' || trim($1, '{}') || '}')")
    End Function

    ' Access's SELECT ... INTO T FROM ... makes the table T of the rows; SQLite's CREATE TABLE T AS SELECT.
    Private ReadOnly IntoTable As New Regex("^\s*SELECT\s+(.*?)\s+INTO\s+(\w+)\s+(?=FROM\b)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Private Function SelectInto(ByVal sql As String) As String
        Return IntoTable.Replace(sql, "CREATE TABLE $2 AS SELECT $1 ")
    End Function

    ' Access's ALTER TABLE T ALTER COLUMN c type ... DEFAULT x gives c the default x; SQLite cannot
    ' change a column's default, so a trigger gives x to c of each row that an INSERT leaves without
    ' it (GenGUID() runs as acc('GENGUID')). DROP TABLE T drops the trigger with T.
    Private ReadOnly AlterDefault As New Regex("^\s*ALTER\s+TABLE\s+(\w+)\s+ALTER\s+COLUMN\s+(\w+)\s.*?\bDEFAULT\s+(.+?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Private Function ColumnDefault(ByVal sql As String) As String
        Return AlterDefault.Replace(sql, "CREATE TRIGGER $1_$2_Default AFTER INSERT ON $1 WHEN NEW.$2 IS NULL BEGIN UPDATE $1 SET $2 = $3 WHERE rowid = NEW.rowid; END")
    End Function

    ' '{' + LinkedRecordID + '}' compares a text column that holds a GUID with a GUID column: Access
    ' keeps the text as the code wrote it (a Guid's ToString, without braces), the stand-in keeps
    ' every GUID as '{...}', so the braces the code adds go round the column's text without its own.
    Private ReadOnly BracedGuid As New Regex("'\{'\s*\|\|\s*([A-Za-z_][\w.""]*)\s*\|\|\s*'\}'")

    ' Access takes (SELECT ...) UNION (SELECT ...); SQLite takes a bracketed member only as a table.
    Private ReadOnly UnionMember As New Regex("(^\s*|\bUNION(?:\s+ALL)?\s*)\(\s*(?=SELECT\b)", RegexOptions.IgnoreCase)

    Private Function UnionMembers(ByVal sql As String) As String
        If sql.IndexOf("UNION", StringComparison.OrdinalIgnoreCase) < 0 Then Return sql
        Return UnionMember.Replace(sql, "$1 SELECT * FROM (")
    End Function

    Private Const Name As String = "(\w+|""[^""]+"")"
    Private ReadOnly UpdateJoin As New Regex("^\s*UPDATE\s+(.*?)\s+SET\s+(.*?)(?:\s+WHERE\s+(.*?))?\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly JoinWord As New Regex("\s+(INNER|LEFT|RIGHT)\s+JOIN\s+", RegexOptions.IgnoreCase)
    ' A joined table: its name, its alias ([AS] a) and, after the first, its ON c; Jet brackets the
    ' first joins of three or more tables: ((A a INNER JOIN B b ON c) INNER JOIN C ON d).
    Private ReadOnly JoinTable As New Regex("^\(*\s*" & Name & "(?:\s+(?:AS\s+)?(?!ON\b)(\w+))?(?:\s+ON\s+(.*))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    ''' <summary>
    ''' Access's UPDATE A INNER JOIN B ON c SET T.x = ... WHERE w becomes SQLite's
    ''' UPDATE T SET x = ... FROM (the other tables) WHERE (c) AND (w); T is the table the SET names
    ''' (by its name or its alias, which it keeps: UPDATE T AS t). With more joins each other table
    ''' goes in the FROM and each ON in the WHERE.
    ''' With a LEFT or RIGHT JOIN, T's rows that have no match take part too: UPDATE T SET x = ...
    ''' WHERE rowid IN (the rows of T that A LEFT/RIGHT JOIN B ON c WHERE w gives).
    ''' </summary>
    Private Function UpdateFrom(ByVal sql As String) As String
        Dim m = UpdateJoin.Match(sql)
        If Not m.Success OrElse Not JoinWord.IsMatch(m.Groups(1).Value) Then Return UpdateSets(sql)
        Dim parts = JoinWord.Split(m.Groups(1).Value), sets = m.Groups(2).Value
        Dim tables As New List(Of Match), ons As New List(Of String)
        For k = 0 To parts.Length - 1 Step 2
            Dim t = JoinTable.Match(parts(k).Trim())
            If Not t.Success Then Return UpdateSets(sql)
            tables.Add(t)
            ' The bracket that closes a join ends its ON.
            Dim c = t.Groups(3).Value.Trim()
            While c.EndsWith(")") AndAlso c.Count(Function(x) x = ")"c) > c.Count(Function(x) x = "("c) : c = c.Remove(c.Length - 1).TrimEnd() : End While
            If k > 0 Then ons.Add("(" & c & ")")
        Next
        Dim ref = Function(t As Match) If(t.Groups(2).Success, t.Groups(2).Value, t.Groups(1).Value)
        Dim target = tables.FindIndex(Function(t) sets.TrimStart().StartsWith(ref(t) & ".", StringComparison.OrdinalIgnoreCase))
        If target < 0 Then target = 0
        Dim tt = tables(target)
        sets = Regex.Replace(sets, "(^|,)\s*" & Regex.Escape(ref(tt)) & "\.", "$1 ", RegexOptions.IgnoreCase)
        Dim update = "UPDATE " & tt.Groups(1).Value & If(tt.Groups(2).Success, " AS " & tt.Groups(2).Value, "") & " SET " & sets
        If parts.Where(Function(p, k) k Mod 2 = 1).Any(Function(p) Not p.Equals("INNER", StringComparison.OrdinalIgnoreCase)) Then
            Return update & " WHERE rowid IN (SELECT " & ref(tt) & ".rowid FROM " & m.Groups(1).Value & If(m.Groups(3).Success, " WHERE " & m.Groups(3).Value, "") & ")"
        End If
        tables.RemoveAt(target)
        Dim where = String.Join(" AND ", ons) & If(m.Groups(3).Success, " AND (" & m.Groups(3).Value & ")", "")
        Return update & " FROM " & String.Join(", ", tables.Select(Function(t) t.Groups(1).Value & If(t.Groups(2).Success, " " & t.Groups(2).Value, ""))) & " WHERE " & where
    End Function

    Private ReadOnly DSumCall As New Regex("\bDSum\(\s*'([^']*)'\s*,\s*'(\w+)'\s*,\s*('(?:[^']|'')*'(?:\s*&\s*\[\w+\]\s*&\s*'(?:[^']|'')*')*)\s*\)", RegexOptions.IgnoreCase)
    Private ReadOnly DSumPart As New Regex("'((?:[^']|'')*)'|\[(\w+)\]")

    ''' <summary>
    ''' Access's DSum('expr', 'Domain', 'criteria ' &amp; [Column] &amp; ' ...') in UPDATE T sums expr
    ''' over Domain's rows that the criteria, built for each row of T with that row's values, picks.
    ''' It becomes (SELECT Sum(CASE WHEN criteria THEN expr END) FROM Domain AS DSumDomain), whose
    ''' criteria read the values from T's row (T.[Column], without the # or ' that the text puts
    ''' round them). CASE, not WHERE, picks the rows, so that the SET list still ends at the
    ''' UPDATE's own WHERE (UpdateSets).
    ''' </summary>
    Private Function DSums(ByVal sql As String) As String
        Dim t = Regex.Match(sql, "^\s*UPDATE\s+(\w+)", RegexOptions.IgnoreCase)
        If Not t.Success OrElse sql.IndexOf("DSum", StringComparison.OrdinalIgnoreCase) < 0 Then Return sql
        Return DSumCall.Replace(sql, Function(m As Match)
                                         Dim crit As New StringBuilder, mark = ""
                                         For Each p As Match In DSumPart.Matches(m.Groups(3).Value)
                                             If p.Groups(2).Success Then
                                                 mark = If(crit.Length > 0 AndAlso "#'".Contains(crit(crit.Length - 1)), crit(crit.Length - 1).ToString(), "")
                                                 crit.Length -= mark.Length
                                                 crit.Append(t.Groups(1).Value).Append(".[").Append(p.Groups(2).Value).Append("]")
                                             Else
                                                 Dim s = p.Groups(1).Value.Replace("''", "'")
                                                 If mark <> "" AndAlso s.StartsWith(mark) Then s = s.Substring(1)
                                                 crit.Append(s) : mark = ""
                                             End If
                                         Next
                                         Return "(SELECT Sum(CASE WHEN " & crit.ToString() & " THEN " & m.Groups(1).Value & " END) FROM " & m.Groups(2).Value & " AS DSumDomain)"
                                     End Function)
    End Function

    Private ReadOnly UpdatePlain As New Regex("^(\s*UPDATE\s+" & Name & "(?:\s+AS\s+(\w+))?\s+SET\s+)(.*?)(\s+WHERE\s+.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    ''' <summary>
    ''' Access's UPDATE T SET T.x = ... (or UPDATE T AS A SET A.x = ...) names the columns it sets
    ''' with their table; SQLite takes them bare.
    ''' </summary>
    Private Function UpdateSets(ByVal sql As String) As String
        Dim m = UpdatePlain.Match(sql)
        If Not m.Success Then Return sql
        Dim names = Regex.Escape(m.Groups(2).Value) & If(m.Groups(3).Success, "|" & Regex.Escape(m.Groups(3).Value), "")
        Return m.Groups(1).Value & Regex.Replace(m.Groups(4).Value, "(^|,)\s*(?:" & names & ")\.", "$1 ", RegexOptions.IgnoreCase) & m.Groups(5).Value
    End Function

    Private Const Amp As String = ChrW(1)
    Private Const Plus As String = ChrW(2)
    Private Const Minus As String = ChrW(3)
    Private ReadOnly Token As New Regex("\s+|'(?:[^']|'')*'|""(?:[^""]|"""")*""|[A-Za-z_][A-Za-z0-9_]*|[0-9][A-Za-z0-9.]*|<=|>=|<>|\|\||.", RegexOptions.Singleline)
    Private ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "DISTINCT", "AS", "FROM", "WHERE", "AND", "OR", "NOT", "ON", "WHEN", "THEN", "ELSE",
        "END", "CASE", "BY", "SET", "VALUES", "LIKE", "IS", "IN", "BETWEEN", "HAVING", "UNION", "JOIN", "ORDER", "GROUP", "LIMIT"}

    ''' <summary>
    ''' Access's &amp; joins text, counts Null as "", writes 12.0 as 12 and binds looser than
    ''' arithmetic: each operand, with the arithmetic around it, becomes IFNULL(CStr(operand),'')
    ''' joined by ||.
    ''' </summary>
    Private Function JoinText(ByVal sql As String) As String
        If Not sql.Contains(Amp) Then Return sql
        Dim t As New List(Of String)
        For Each m As Match In Token.Matches(sql) : t.Add(m.Value) : Next
        Dim k = t.IndexOf(Amp)
        While k >= 0
            Dim a = Operand(t, k, -1), b = Operand(t, k, 1)
            Dim left = String.Concat(t.GetRange(a, k - a)).Trim(), right = String.Concat(t.GetRange(k + 1, b - k)).Trim()
            t.RemoveRange(a, b - a + 1)
            t.Insert(a, " " & Wrap(left) & " || " & Wrap(right) & " ")
            ' An & inside either operand (a function's argument) becomes its own token again.
            Dim joined = String.Concat(t)
            t.Clear()
            For Each m As Match In Token.Matches(joined) : t.Add(m.Value) : Next
            k = t.IndexOf(Amp)
        End While
        Return String.Concat(t)
    End Function

    ''' <summary>
    ''' Access's + between two columns or values joins text and adds numbers, and + and - count days
    ''' with a date (a date minus a date is the days between them): a + b and a - b with no * / %
    ''' beside them become acc('PLUS', a, b) and acc('MINUS', a, b), left to right; beside those, or
    ''' with no left operand (a negative number), they stay arithmetic.
    ''' </summary>
    Private Function PlusText(ByVal sql As String) As String
        If Not sql.Contains(Plus) AndAlso Not sql.Contains(Minus) Then Return sql
        Dim t As New List(Of String)
        For Each m As Match In Token.Matches(sql) : t.Add(m.Value) : Next
        Dim isSign As Predicate(Of String) = Function(x) x = Plus OrElse x = Minus
        Dim k = t.FindIndex(isSign)
        While k >= 0
            Dim a = Operand(t, k, -1, False), b = Operand(t, k, 1, False)
            Dim p = a - 1, q = b + 1
            While p >= 0 AndAlso t(p).Trim() = "" : p -= 1 : End While
            While q < t.Count AndAlso t(q).Trim() = "" : q += 1 : End While
            If a = k OrElse b = k OrElse (p >= 0 AndAlso "*/%".Contains(t(p))) OrElse (q < t.Count AndAlso "*/%".Contains(t(q))) Then
                t(k) = If(t(k) = Plus, "+", "-")
            Else
                Dim left = String.Concat(t.GetRange(a, k - a)).Trim(), right = String.Concat(t.GetRange(k + 1, b - k)).Trim()
                Dim name = If(t(k) = Plus, "PLUS", "MINUS")
                t.RemoveRange(a, b - a + 1)
                t.Insert(a, "acc('" & name & "', " & left & ", " & right & ")")
                ' A + or - inside either operand becomes its own token again.
                Dim joined = String.Concat(t)
                t.Clear()
                For Each m As Match In Token.Matches(joined) : t.Add(m.Value) : Next
            End If
            k = t.FindIndex(isSign)
        End While
        Return String.Concat(t)
    End Function

    Private Function Wrap(ByVal operand As String) As String
        If operand = "" OrElse operand.StartsWith("IFNULL(") OrElse operand.StartsWith("'") Then Return operand
        Return "IFNULL(acc('CSTR', " & operand & "),'')"
    End Function

    Private Function IsName(ByVal s As String) As Boolean
        Return (Char.IsLetter(s(0)) OrElse s(0) = "_"c OrElse s(0) = """"c) AndAlso Not Keywords.Contains(s)
    End Function

    ''' <summary>Index of the far end of the operand beside token k, going in direction d.</summary>
    Private Function Operand(ByVal t As List(Of String), ByVal k As Integer, ByVal d As Integer, Optional ByVal chain As Boolean = True) As Integer
        Dim i = k + d, last = k
        Dim open = If(d > 0, "(", ")"), close = If(d > 0, ")", "(")
        Dim inRange = Function(x As Integer) x >= 0 AndAlso x < t.Count
        Do
            While inRange(i) AndAlso t(i).Trim() = "" : i += d : End While
            If Not inRange(i) Then Exit Do
            If d > 0 AndAlso (t(i) = "-" OrElse t(i) = Minus) Then i += 1 : Continue Do
            If t(i) = open Then
                Dim depth = 0
                Do
                    If t(i) = open Then depth += 1
                    If t(i) = close Then depth -= 1
                    If depth = 0 Then Exit Do
                    i += d
                Loop While inRange(i)
                If Not inRange(i) Then Exit Do
                If d < 0 AndAlso i > 0 AndAlso IsName(t(i - 1)) Then i -= 1
            ElseIf IsName(t(i)) OrElse t(i)(0) = "'"c OrElse Char.IsDigit(t(i)(0)) Then
                If d > 0 AndAlso i + 1 < t.Count AndAlso t(i + 1) = "(" Then i += 1 : Continue Do
            Else
                Exit Do
            End If
            last = i
            i += d
            While inRange(i + d) AndAlso t(i) = "." : last = i + d : i += 2 * d : End While
            Dim j = i
            While inRange(j) AndAlso t(j).Trim() = "" : j += d : End While
            If Not chain OrElse Not inRange(j) OrElse t(j).Length <> 1 OrElse Not "+-*/%".Contains(t(j)) Then Exit Do
            i = j + d
        Loop
        Return last
    End Function

    Private Function IsNullValue(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse IsDBNull(v)
    End Function

    ' Whether s is a date in the stored text form (DateForm), and that date.
    Friend Function StoredDate(ByVal s As String, ByRef d As Date) As Boolean
        Return s IsNot Nothing AndAlso Date.TryParseExact(s, DateForm, CultureInfo.InvariantCulture, DateTimeStyles.None, d)
    End Function

    Private Function AsDate(ByVal v As Object) As Date
        If TypeOf v Is Date Then Return CDate(v)
        If TypeOf v Is Double OrElse TypeOf v Is Long Then Return Date.FromOADate(CDbl(v))
        Dim d As Date
        If Date.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Date.Parse(CStr(v), US)
    End Function

    Private Function Truth(ByVal v As Object) As Boolean
        If IsNullValue(v) Then Return False
        If TypeOf v Is String Then
            Dim d As Double
            If Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d <> 0
            Return CStr(v).Equals("True", StringComparison.OrdinalIgnoreCase)
        End If
        Return CDbl(v) <> 0
    End Function

    Private Function Num(ByVal v As Object) As Double
        If TypeOf v Is String Then Return Conversion.Val(CStr(v))
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
    End Function

    Private Function Str(ByVal v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Access's Format: named formats, then Access date patterns, then number patterns.</summary>
    Private Function AccessFormat(ByVal v As Object, ByVal fmt As String) As String
        Dim named As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Currency", "C2"}, {"Fixed", "F2"}, {"Standard", "N2"}, {"Percent", "P2"}, {"General Number", "G"}}
        Dim dates As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Short Date", "M/d/yyyy"}, {"Medium Date", "dd-MMM-yy"}, {"Long Date", "dddd, MMMM d, yyyy"},
            {"General Date", "M/d/yyyy h:mm:ss tt"}, {"Short Time", "HH:mm"}, {"Medium Time", "hh:mm tt"},
            {"Long Time", "h:mm:ss tt"}}
        Dim d As Double
        Dim isNumber = Not TypeOf v Is String OrElse Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d)
        If isNumber AndAlso named.ContainsKey(fmt) Then Return Num(v).ToString(named(fmt), US)
        If dates.ContainsKey(fmt) Then Return AsDate(v).ToString(dates(fmt), US)
        If Not isNumber Then
            Dim dt As Date
            If Not Date.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then Return CStr(v)
            ' Access: m is the month unless it follows an hour, n is the minute, AM/PM is tt.
            Dim twelve = fmt.ToUpperInvariant().Contains("AM/PM")
            Dim net As New StringBuilder, afterHour = False
            For Each ch In fmt.Replace("AM/PM", "t").Replace("am/pm", "t")
                Select Case ch
                    Case "m"c, "M"c : net.Append(If(afterHour, "m", "M"))
                    Case "n"c, "N"c : net.Append("m")
                    Case "h"c, "H"c : net.Append(If(twelve, "h", "H")) : afterHour = True
                    Case "t"c : net.Append("tt")
                    Case "y"c, "d"c, "s"c : net.Append(ch)
                    Case Else
                        net.Append(If(Char.IsLetter(ch), "\" & ch, ch.ToString()))
                        If ch <> ":"c Then afterHour = False
                End Select
            Next
            Return dt.ToString(net.ToString(), US)
        End If
        Return Num(v).ToString(fmt, US)
    End Function

    Private ReadOnly FromWord As New Regex("\G\s+FROM\b", RegexOptions.IgnoreCase)
    Private ReadOnly Aliased As New Regex("^\s*(?:SELECT\s+(?:DISTINCT\s+|TOP\s+\d+\s+)?)?(.*?)\s+AS\s+\[?([^\]]*?)\]?\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly Conversions As String() = {"CDBL", "CSNG", "CINT", "CLNG", "CCUR", "CSTR", "CDATE", "CBOOL"}
    Private ReadOnly Converted As Type() = {GetType(Double), GetType(Single), GetType(Short), GetType(Integer), GetType(Decimal), GetType(String), GetType(Date), GetType(Boolean)}

    ''' <summary>Access types an expression column from its expression, rows or none: CDbl(...) as a
    ''' Double (and so on for the other conversions), a quoted text as a String, arithmetic (* or /)
    ''' as a Double. The first SELECT's named expressions (x AS name) and those types, for a result
    ''' without rows, whose expression columns SQLite leaves untyped (OleDbDataReader).</summary>
    Friend Function ExpressionTypes(ByVal sql As String) As Dictionary(Of String, Type)
        Dim types As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Dim depth = 0, start = 0, quote As Char = Nothing
        For i = 0 To sql.Length
            Dim c As Char = If(i < sql.Length, sql(i), ","c)
            If quote <> Nothing Then
                If c = quote Then quote = Nothing
            ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
                quote = If(c = "["c, "]"c, c)
            ElseIf c = "("c OrElse c = ")"c Then
                depth += If(c = "("c, 1, -1)
            ElseIf depth = 0 AndAlso (c = ","c OrElse FromWord.IsMatch(sql, i)) Then
                Dim m = Aliased.Match(sql.Substring(start, i - start)), e = m.Groups(1).Value
                Dim k = Array.IndexOf(Conversions, Regex.Match(e, "^\w+(?=\s*\()").Value.ToUpperInvariant())
                If k >= 0 Then
                    types(m.Groups(2).Value) = Converted(k)
                ElseIf Regex.IsMatch(e, "^('[^']*'|""[^""]*"")$") Then
                    types(m.Groups(2).Value) = GetType(String)
                ElseIf Regex.IsMatch(e, "^[^'""&]*[*/][^'""&]*$") Then
                    types(m.Groups(2).Value) = GetType(Double)
                End If
                If c <> ","c Then Exit For
                start = i + 1
            End If
        Next
        Return types
    End Function

    ''' <summary>Access's meaning of each function that Translate sends as acc('NAME', ...).</summary>
    Friend Function Invoke(ByVal name As String, ByVal a As Object()) As Object
        Select Case name
            Case "IIF" : Return If(Truth(a(0)), a(1), a(2))
            Case "SWITCH"
                For k = 0 To a.Length - 2 Step 2
                    If Truth(a(k)) Then Return a(k + 1)
                Next
                Return DBNull.Value
            Case "ISNULL"
                If a.Length > 1 Then Return If(IsNullValue(a(0)), a(1), a(0))
                Return If(IsNullValue(a(0)), -1L, 0L)
            Case "NZ" : Return If(IsNullValue(a(0)), If(a.Length > 1, a(1), ""), a(0))
            Case "NOW" : Return ToStored(Date.Now)
            Case "DATE" : Return ToStored(Date.Today)
            Case "GENGUID" : Return ToStored(Guid.NewGuid())
        End Select
        If a.Length = 0 OrElse IsNullValue(a(0)) Then Return DBNull.Value
        Select Case name
            Case "FORMAT" : Return If(a.Length > 1 AndAlso Not IsNullValue(a(1)), AccessFormat(a(0), Str(a(1))), Str(a(0)))
            Case "DATEADD" : Return ToStored(DateAndTime.DateAdd(Str(a(0)), Num(a(1)), AsDate(a(2))))
            Case "DATEDIFF"
                If IsNullValue(a(1)) OrElse IsNullValue(a(2)) Then Return DBNull.Value
                Dim first = If(a.Length > 3, CType(CInt(Num(a(3))), FirstDayOfWeek), FirstDayOfWeek.Sunday)
                Return DateAndTime.DateDiff(Str(a(0)), AsDate(a(1)), AsDate(a(2)), first)
            Case "DATEPART"
                If IsNullValue(a(1)) Then Return DBNull.Value
                Dim first = If(a.Length > 2, CType(CInt(Num(a(2))), FirstDayOfWeek), FirstDayOfWeek.Sunday)
                Return CLng(DateAndTime.DatePart(Str(a(0)), AsDate(a(1)), first))
            Case "DATEVALUE" : Return ToStored(AsDate(a(0)).Date)
            Case "CDATE" : Return ToStored(AsDate(a(0)))
            Case "DATESERIAL" : Return ToStored(DateAndTime.DateSerial(CInt(Num(a(0))), CInt(Num(a(1))), CInt(Num(a(2)))))
            Case "YEAR" : Return CLng(AsDate(a(0)).Year)
            Case "MONTH" : Return CLng(AsDate(a(0)).Month)
            Case "DAY" : Return CLng(AsDate(a(0)).Day)
            Case "HOUR" : Return CLng(AsDate(a(0)).Hour)
            Case "MINUTE" : Return CLng(AsDate(a(0)).Minute)
            Case "SECOND" : Return CLng(AsDate(a(0)).Second)
            Case "WEEKDAY" : Return CLng(DateAndTime.Weekday(AsDate(a(0)), If(a.Length > 1, CType(CInt(Num(a(1))), FirstDayOfWeek), FirstDayOfWeek.Sunday)))
            Case "LEFT" : Return Strings.Left(Str(a(0)), CInt(Num(a(1))))
            Case "RIGHT" : Return Strings.Right(Str(a(0)), CInt(Num(a(1))))
            Case "MID" : Return If(a.Length > 2, Strings.Mid(Str(a(0)), CInt(Num(a(1))), CInt(Num(a(2)))), Strings.Mid(Str(a(0)), CInt(Num(a(1)))))
            Case "LEN" : Return CLng(Str(a(0)).Length)
            Case "UCASE" : Return Str(a(0)).ToUpper()
            Case "LCASE" : Return Str(a(0)).ToLower()
            Case "INSTR"
                If a.Length > 2 Then
                    If IsNullValue(a(1)) OrElse IsNullValue(a(2)) Then Return DBNull.Value
                    Return CLng(Strings.InStr(CInt(Num(a(0))), Str(a(1)), Str(a(2)), CompareMethod.Text))
                End If
                If IsNullValue(a(1)) Then Return DBNull.Value
                Return CLng(Strings.InStr(Str(a(0)), Str(a(1)), CompareMethod.Text))
            Case "STRCOMP"
                If IsNullValue(a(1)) Then Return DBNull.Value
                Return CLng(Strings.StrComp(Str(a(0)), Str(a(1)), If(a.Length > 2 AndAlso Num(a(2)) = 0, CompareMethod.Binary, CompareMethod.Text)))
            Case "CHR" : Return Strings.ChrW(CInt(Num(a(0)))).ToString()
            Case "ASC" : Return CLng(Strings.AscW(Str(a(0))))
            Case "SPACE" : Return Strings.Space(CInt(Num(a(0))))
            Case "VAL" : Return Conversion.Val(Str(a(0)))
            Case "STR" : Return If(Num(a(0)) >= 0, " ", "") & Str(a(0))
            Case "CSTR" : Return Str(a(0))
            Case "MINUS"
                If IsNullValue(a(0)) OrElse IsNullValue(a(1)) Then Return DBNull.Value
                Dim d0, d1 As Date
                If TypeOf a(0) Is String AndAlso StoredDate(CStr(a(0)), d0) Then
                    ' A date less a date is the days between them; less a number, a date that many days before.
                    If TypeOf a(1) Is String AndAlso StoredDate(CStr(a(1)), d1) Then Return (d0 - d1).TotalDays
                    Return ToStored(d0.AddDays(-Num(a(1))))
                End If
                If TypeOf a(0) Is Long AndAlso TypeOf a(1) Is Long Then Return CLng(a(0)) - CLng(a(1))
                Return Num(a(0)) - Num(a(1))
            Case "PLUS"
                If IsNullValue(a(1)) Then Return DBNull.Value
                Dim x As Double, dt As Date
                Dim xn = Not TypeOf a(0) Is String OrElse Double.TryParse(CStr(a(0)), NumberStyles.Float, CultureInfo.InvariantCulture, x)
                Dim yn = Not TypeOf a(1) Is String OrElse Double.TryParse(CStr(a(1)), NumberStyles.Float, CultureInfo.InvariantCulture, x)
                If xn AndAlso yn Then
                    If TypeOf a(0) Is Long AndAlso TypeOf a(1) Is Long Then Return CLng(a(0)) + CLng(a(1))
                    Return Num(a(0)) + Num(a(1))
                End If
                ' A date and a number add days.
                If yn AndAlso StoredDate(CStr(a(0)), dt) Then Return ToStored(dt.AddDays(Num(a(1))))
                Return Str(a(0)) & Str(a(1))
            Case "CINT", "CLNG" : Return CLng(Math.Round(Num(a(0)), MidpointRounding.ToEven))
            Case "CDBL", "CCUR", "CSNG" : Return Num(a(0))
            Case "CBOOL" : Return If(Truth(a(0)), -1L, 0L)
            Case "INT" : Return Math.Floor(Num(a(0)))
            Case "FIX" : Return Math.Truncate(Num(a(0)))
            Case "SGN" : Return CLng(Math.Sign(Num(a(0))))
        End Select
        Throw New ArgumentException("Undefined function '" & name & "' in expression.")
    End Function
End Module

' An error is handed back as the function's value, which Mono.Data.Sqlite passes to
' sqlite3_result_error, so the statement fails as Access's does: an exception thrown from here
' would unwind through sqlite3_step's native frames and leave the connection's SQLite mutex locked,
' and the finalizer thread, finalizing one of its statements under Mono.Data.Sqlite's global lock,
' would then wait forever and every later statement with it.
''' <summary>The one SQLite function behind every Access function: acc('NAME', args...).</summary>
<SqliteFunction(Name:="acc", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Friend Class AccessFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args As Object()) As Object
        Dim rest(args.Length - 2) As Object
        Array.Copy(args, 1, rest, 0, rest.Length)
        Try
            Return AccessSql.Invoke(CStr(args(0)), rest)
        Catch ex As IndexOutOfRangeException
            Return New ArgumentException("Wrong number of arguments used with function in query expression '" & CStr(args(0)) & "'.")
        Catch ex As Exception
            Return ex
        End Try
    End Function
End Class
