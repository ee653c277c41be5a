' Part of the Jet/OLE DB provider stand-in: translates one Jet SQL statement into SQLite, construct
' by construct, runs it on the connection's SQLite database and types the results as Jet would.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Friend NotInheritable Class JetSql
        Implements IDisposable

        Private Enum Kind
            Space
            Word
            Str
            Brk
            Num
            Sym
        End Enum

        Private Class Tok
            Public ReadOnly Kind As Kind
            Public Text As String

            Public Sub New(ByVal kind As Kind, ByVal text As String)
                Me.Kind = kind
                Me.Text = text
            End Sub

            Public Function IsWord(ByVal ParamArray words() As String) As Boolean
                If Kind <> Kind.Word Then Return False
                For Each w As String In words
                    If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            End Function

            Public Function IsSym(ByVal s As String) As Boolean
                Return Kind = Kind.Sym AndAlso Text = s
            End Function

            ''' <summary>A name without its brackets, or a string literal's content.</summary>
            Public ReadOnly Property Bare As String
                Get
                    If Kind = Kind.Brk Then Return Text.Substring(1, Text.Length - 2)
                    If Kind = Kind.Str Then Return Text.Substring(1, Text.Length - 2).Replace("''", "'")
                    Return Text
                End Get
            End Property
        End Class

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly JetDates As String() = {"M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt"}
        Private Shared functionsRegistered As Boolean

        Private ReadOnly m_conn As OleDbConnection
        Private ReadOnly m_db As SqliteConnection
        Private ReadOnly m_text As String
        Private ReadOnly m_params As List(Of OleDbParameter)
        Private ReadOnly m_attached As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Private ReadOnly m_temps As New List(Of String)

        Public Sub New(ByVal conn As OleDbConnection, ByVal text As String, ByVal params As List(Of OleDbParameter))
            m_conn = conn
            m_db = conn.Sqlite
            m_text = text
            m_params = params
        End Sub

#Region "Connection strings, paths and functions"

        Public Shared Function ConnectionValue(ByVal connectionString As String, ByVal key As String) As String
            For Each part As String In If(connectionString, "").Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                ' The string is cut at every semicolon, so a quoted value that holds a semicolon
                ' is split there and keeps its quote marks. OLE DB connection string rules instead
                ' read a quoted value whole. A key that is absent gives an empty string.
                If eq > 0 AndAlso String.Equals(part.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return part.Substring(eq + 1).Trim()
            Next
            Return ""
        End Function

        ''' <summary>A Windows path as this machine's file system names it.</summary>
        Public Shared Function MapPath(ByVal windowsPath As String) As String
            Return If(windowsPath, "").Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        Public Shared Sub RegisterFunctions()
            If functionsRegistered Then Return
            ' Only Val and First are added as Jet functions. Any other Jet function, such as Mid,
            ' reaches SQLite under its Jet name. SQLite rejects it with a no-such-function error
            ' when it has no function of that name, whereas Jet would evaluate it.
            SqliteFunction.RegisterFunction(GetType(ValFunction))
            SqliteFunction.RegisterFunction(GetType(FirstFunction))
            functionsRegistered = True
        End Sub

#End Region

#Region "Running"

        ''' <summary>Runs the statement and returns the rows it wrote.</summary>
        Public Function Execute() As Integer
            Dim toks As List(Of Tok) = Translate()
            Dim first As Tok = toks.FirstOrDefault(Function(t) t.Kind <> Kind.Space)
            If first IsNot Nothing AndAlso first.IsWord("SELECT") Then
                Dim into As Integer = TopLevelWord(toks, 0, "INTO", "FROM")
                If into >= 0 Then Return SelectInto(toks, into)
            ElseIf first IsNot Nothing AndAlso first.IsWord("INSERT") Then
                toks = NameInsertColumns(toks)
            ElseIf first IsNot Nothing AndAlso first.IsWord("UPDATE") Then
                toks = RewriteUpdate(toks)
            End If
            Using cmd As SqliteCommand = Command(Render(toks))
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Adds the statement's rows to table, typed by the columns' declared types.</summary>
        Public Function Fill(ByVal table As DataTable) As Integer
            Dim names As New List(Of String), types As New List(Of Type), rows As New List(Of Object())
            Read(Render(Translate()), names, types, rows)
            For i As Integer = 0 To names.Count - 1
                If Not table.Columns.Contains(names(i)) Then table.Columns.Add(names(i), types(i))
            Next
            For Each values As Object() In rows
                Dim row As DataRow = table.NewRow()
                For i As Integer = 0 To names.Count - 1
                    row(names(i)) = ToClr(values(i), table.Columns(names(i)).DataType)
                Next
                table.Rows.Add(row)
            Next
            Return rows.Count
        End Function

        Private Function Command(ByVal sql As String) As SqliteCommand
            Dim cmd As New SqliteCommand(sql, m_db)
            For Each p As OleDbParameter In m_params
                cmd.Parameters.Add(New SqliteParameter() With {.Value = ToSqlite(p.Value)})
            Next
            Return cmd
        End Function

        ''' <summary>Reads every row; a column's type is its declared type, or else its values'.</summary>
        Private Sub Read(ByVal sql As String, ByVal names As List(Of String), ByVal types As List(Of Type), ByVal rows As List(Of Object()))
            Dim declared As New List(Of String)
            Using cmd As SqliteCommand = Command(sql)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To r.FieldCount - 1
                        Dim name As String = r.GetName(i), n As Integer = 1
                        While names.Contains(name, StringComparer.OrdinalIgnoreCase)
                            n += 1
                            name = r.GetName(i) & n
                        End While
                        names.Add(name)
                        declared.Add(r.GetDataTypeName(i))
                    Next
                    While r.Read()
                        Dim values(r.FieldCount - 1) As Object
                        r.GetValues(values)
                        rows.Add(values)
                    End While
                End Using
            End Using
            For i As Integer = 0 To names.Count - 1
                Dim column As Integer = i
                types.Add(If(ClrType(declared(i)), InferType(rows.Select(Function(v) v(column)))))
            Next
        End Sub

        Private Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd As New SqliteCommand(sql, m_db)
                For Each v As Object In values
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = v})
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each t As String In m_temps
                Run("DROP TABLE IF EXISTS temp.[" & t & "]")
            Next
            For Each schema As String In m_attached.Values
                Run("DETACH DATABASE " & schema)
            Next
        End Sub

#End Region

#Region "Tokens"

        Private Shared Function Tokenize(ByVal text As String) As List(Of Tok)
            Dim toks As New List(Of Tok)
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i), j As Integer = i + 1
                If Char.IsWhiteSpace(c) Then
                    While j < text.Length AndAlso Char.IsWhiteSpace(text(j)) : j += 1 : End While
                    toks.Add(New Tok(Kind.Space, text.Substring(i, j - i)))
                ElseIf c = "'"c Then
                    ' A quote inside a string is written twice.
                    While j < text.Length AndAlso (text(j) <> "'"c OrElse j + 1 < text.Length AndAlso text(j + 1) = "'"c)
                        j += If(text(j) = "'"c, 2, 1)
                    End While
                    j = Math.Min(j + 1, text.Length)
                    toks.Add(New Tok(Kind.Str, text.Substring(i, j - i)))
                ElseIf c = "["c Then
                    j = text.IndexOf("]"c, i)
                    If j < 0 Then j = text.Length - 1
                    Dim inner As String = text.Substring(i + 1, j - i - 1).Trim()
                    ' A bracketed derived table [(SELECT ...)]. is the plain (SELECT ...).
                    If inner.StartsWith("(") AndAlso j + 1 < text.Length AndAlso text(j + 1) = "."c Then
                        toks.AddRange(Tokenize(inner))
                        j += 2
                    Else
                        j += 1
                        toks.Add(New Tok(Kind.Brk, text.Substring(i, j - i)))
                    End If
                ElseIf c = "#"c AndAlso JetDate(text, i, j) Then
                    ' Only the three m/d/yyyy forms in JetDates become date literals. Another
                    ' #...# literal that Jet also accepts, such as #yyyy-mm-dd# or a time without
                    ' seconds, fails JetDate and is left as a bare # symbol token.
                    toks.Add(New Tok(Kind.Str, "'" & DateTime.ParseExact(text.Substring(i + 1, j - i - 2), JetDates, Inv, DateTimeStyles.None).ToString("yyyy-MM-dd HH:mm:ss", Inv) & "'"))
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c) : j += 1 : End While
                    toks.Add(New Tok(Kind.Word, text.Substring(i, j - i)))
                ElseIf Char.IsDigit(c) Then
                    While j < text.Length AndAlso (Char.IsDigit(text(j)) OrElse text(j) = "."c) : j += 1 : End While
                    If j + 1 < text.Length AndAlso (text(j) = "E"c OrElse text(j) = "e"c) AndAlso (Char.IsDigit(text(j + 1)) OrElse text(j + 1) = "+"c OrElse text(j + 1) = "-"c) Then
                        j += 2
                        While j < text.Length AndAlso Char.IsDigit(text(j)) : j += 1 : End While
                    End If
                    toks.Add(New Tok(Kind.Num, text.Substring(i, j - i)))
                Else
                    toks.Add(New Tok(Kind.Sym, c.ToString()))
                End If
                i = j
            End While
            Return toks
        End Function

        ''' <summary>True when text(i) opens a #m/d/yyyy# literal; j is then just past it.</summary>
        Private Shared Function JetDate(ByVal text As String, ByVal i As Integer, ByRef j As Integer) As Boolean
            Dim close As Integer = text.IndexOf("#"c, i + 1)
            If close < 0 Then Return False
            Dim d As DateTime
            If Not DateTime.TryParseExact(text.Substring(i + 1, close - i - 1), JetDates, Inv, DateTimeStyles.None, d) Then Return False
            j = close + 1
            Return True
        End Function

        Private Shared Function Render(ByVal toks As IEnumerable(Of Tok)) As String
            Dim sb As New StringBuilder
            For Each t As Tok In toks
                sb.Append(t.Text)
            Next
            Return sb.ToString()
        End Function

        Private Shared Function NextSig(ByVal toks As List(Of Tok), ByVal i As Integer) As Integer
            While i < toks.Count AndAlso toks(i).Kind = Kind.Space : i += 1 : End While
            Return i
        End Function

        Private Shared Function PrevSig(ByVal toks As List(Of Tok), ByVal i As Integer) As Integer
            While i >= 0 AndAlso toks(i).Kind = Kind.Space : i -= 1 : End While
            Return i
        End Function

        Private Shared Function MatchParen(ByVal toks As List(Of Tok), ByVal open As Integer) As Integer
            Dim depth As Integer = 0
            For i As Integer = open To toks.Count - 1
                If toks(i).IsSym("(") Then depth += 1
                If toks(i).IsSym(")") Then depth -= 1
                If depth = 0 Then Return i
            Next
            Return toks.Count - 1
        End Function

        ''' <summary>The first word at parenthesis depth 0 from start, or -1 when a stop word or the end comes first.</summary>
        Private Shared Function TopLevelWord(ByVal toks As List(Of Tok), ByVal start As Integer, ByVal word As String, ByVal ParamArray stops() As String) As Integer
            Dim depth As Integer = 0
            For i As Integer = start To toks.Count - 1
                If toks(i).IsSym("(") Then depth += 1
                If toks(i).IsSym(")") Then depth -= 1
                If depth = 0 AndAlso toks(i).IsWord(word) Then Return i
                If depth = 0 AndAlso toks(i).IsWord(stops) Then Return -1
            Next
            Return -1
        End Function

        ''' <summary>Splits toks at the commas of parenthesis depth 0.</summary>
        Private Shared Function SplitTopLevel(ByVal toks As List(Of Tok)) As List(Of List(Of Tok))
            Dim parts As New List(Of List(Of Tok)) From {New List(Of Tok)}
            Dim depth As Integer = 0
            For Each t As Tok In toks
                If t.IsSym("(") Then depth += 1
                If t.IsSym(")") Then depth -= 1
                If depth = 0 AndAlso t.IsSym(",") Then
                    parts.Add(New List(Of Tok))
                Else
                    parts(parts.Count - 1).Add(t)
                End If
            Next
            Return parts
        End Function

#End Region

#Region "Constructs"

        ''' <summary>The Jet constructs that SQLite reads otherwise, rewritten in place.</summary>
        Private Function Translate() As List(Of Tok)
            Dim toks As List(Of Tok) = Tokenize(m_text)
            While toks.Count > 0 AndAlso (toks(toks.Count - 1).Kind = Kind.Space OrElse toks(toks.Count - 1).IsSym(";"))
                toks.RemoveAt(toks.Count - 1)
            End While
            TextDriverSources(toks)
            ExternalTables(toks)
            For i As Integer = toks.Count - 1 To 0 Step -1
                Dim t As Tok = toks(i)
                If t.IsSym("!") Then
                    t.Text = "."
                ElseIf t.IsSym("/") Then
                    ' Jet divides in floating point even when both sides are whole numbers.
                    toks.Insert(i, New Tok(Kind.Sym, "*1.0"))
                ElseIf t.IsWord("Left") AndAlso NextSig(toks, i + 1) < toks.Count AndAlso toks(NextSig(toks, i + 1)).IsSym("(") Then
                    ' Left(x, n) is substr(x, 1, n).
                    Dim open As Integer = NextSig(toks, i + 1)
                    Dim args As List(Of List(Of Tok)) = SplitTopLevel(toks.GetRange(open + 1, MatchParen(toks, open) - open - 1))
                    Dim comma As Integer = open + 1 + args(0).Count
                    toks.Insert(comma + 1, New Tok(Kind.Sym, "1,"))
                    t.Text = "substr"
                End If
            Next
            Dim first As Integer = NextSig(toks, 0)
            If first < toks.Count AndAlso toks(first).IsWord("CREATE", "ALTER") Then MapDdlTypes(toks)
            Return toks
        End Function

        ''' <summary>
        ''' [name#CSV] IN 'dir' 'text;database=dir;...': the CSV file name.CSV of that folder (the
        ''' first folder when it is given, else the connect string's) is loaded into a temporary table.
        ''' </summary>
        Private Sub TextDriverSources(ByVal toks As List(Of Tok))
            For i As Integer = toks.Count - 1 To 0 Step -1
                If toks(i).Kind <> Kind.Brk OrElse Not toks(i).Bare.Contains("#") Then Continue For
                Dim inWord As Integer = NextSig(toks, i + 1)
                If inWord >= toks.Count OrElse Not toks(inWord).IsWord("IN") Then Continue For
                Dim db As Integer = NextSig(toks, inWord + 1)
                Dim connect As Integer = NextSig(toks, db + 1)
                If connect >= toks.Count OrElse toks(db).Kind <> Kind.Str OrElse toks(connect).Kind <> Kind.Str Then Continue For
                Dim folder As String = If(toks(db).Bare <> "", toks(db).Bare, ConnectionValue(toks(connect).Bare, "database"))
                Dim table As String = LoadCsv(FindFile(MapPath(folder), toks(i).Bare.Replace("#"c, "."c)))
                toks.RemoveRange(i + 1, connect - i)
                toks(i) = New Tok(Kind.Word, "temp." & table)
            Next
        End Sub

        Private Shared Function FindFile(ByVal folder As String, ByVal name As String) As String
            If Directory.Exists(folder) Then
                For Each f As String In Directory.GetFiles(folder)
                    If String.Equals(Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
                Next
            End If
            Throw New FileNotFoundException("The text file '" & name & "' was not found in '" & folder & "'.")
        End Function

        ''' <summary>T IN 'other.mdb': the other database is attached and T read from it.</summary>
        Private Sub ExternalTables(ByVal toks As List(Of Tok))
            For i As Integer = toks.Count - 1 To 0 Step -1
                If Not toks(i).IsWord("IN") Then Continue For
                Dim file As Integer = NextSig(toks, i + 1), table As Integer = PrevSig(toks, i - 1)
                If file >= toks.Count OrElse toks(file).Kind <> Kind.Str OrElse table < 0 OrElse (toks(table).Kind <> Kind.Word AndAlso toks(table).Kind <> Kind.Brk) Then Continue For
                Dim target As String = Path.GetFullPath(MapPath(toks(file).Bare))
                Dim schema As String = "main"
                If target <> Path.GetFullPath(m_conn.DatabasePath) Then
                    If Not m_attached.TryGetValue(target, schema) Then
                        If Not IO.File.Exists(target) Then Throw New FileNotFoundException("Could not find file '" & target & "'.", target)
                        schema = "db" & (m_attached.Count + 1)
                        Run("ATTACH DATABASE ? AS " & schema, target)
                        m_attached(target) = schema
                    End If
                End If
                toks.RemoveRange(table + 1, file - table)
                toks(table) = New Tok(Kind.Word, schema & "." & toks(table).Text)
            Next
        End Sub

        ''' <summary>The column types of CREATE TABLE and ALTER TABLE ... ADD, in SQLite's names.</summary>
        Private Shared Sub MapDdlTypes(ByVal toks As List(Of Tok))
            Dim depth As Integer = 0
            For i As Integer = 0 To toks.Count - 1
                If toks(i).IsSym("(") Then depth += 1
                If toks(i).IsSym(")") Then depth -= 1
                Dim startsColumn As Boolean = (depth = 1 AndAlso (toks(i).IsSym("(") OrElse toks(i).IsSym(","))) OrElse (depth = 0 AndAlso toks(i).IsWord("ADD"))
                If Not startsColumn Then Continue For
                Dim name As Integer = NextSig(toks, i + 1)
                If name < toks.Count AndAlso toks(name).IsWord("COLUMN") Then name = NextSig(toks, name + 1)
                Dim type As Integer = NextSig(toks, name + 1)
                If type >= toks.Count OrElse toks(type).Kind <> Kind.Word Then Continue For
                Dim isArray As Boolean = type + 1 < toks.Count AndAlso toks(type + 1).Text = "[]"
                toks(type).Text = If(isArray, "BLOB", DdlType(toks(type).Text))
                If isArray Then toks.RemoveAt(type + 1)
            Next
        End Sub

        ''' <summary>SELECT ... INTO T FROM ...: T is created with the result's column types, then filled.</summary>
        Private Function SelectInto(ByVal toks As List(Of Tok), ByVal into As Integer) As Integer
            Dim nameAt As Integer = NextSig(toks, into + 1)
            Dim target As String = toks(nameAt).Text
            toks.RemoveRange(into, nameAt - into + 1)
            Dim sql As String = Render(toks)
            Dim names As New List(Of String), types As New List(Of Type), rows As New List(Of Object())
            Read(sql, names, types, rows)
            Dim columns As New List(Of String)
            For i As Integer = 0 To names.Count - 1
                columns.Add("[" & names(i) & "] " & DdlType(types(i).Name))
            Next
            Using cmd As New SqliteCommand("CREATE TABLE " & target & " (" & String.Join(", ", columns) & ")", m_db)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd As SqliteCommand = Command("INSERT INTO " & target & " " & sql)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>INSERT INTO T SELECT ...: Jet pairs the columns by name, SQLite by position.</summary>
        Private Function NameInsertColumns(ByVal toks As List(Of Tok)) As List(Of Tok)
            Dim target As Integer = NextSig(toks, NextSig(toks, NextSig(toks, 0) + 1) + 1)
            Dim selectAt As Integer = NextSig(toks, target + 1)
            If selectAt >= toks.Count OrElse Not toks(selectAt).IsWord("SELECT") Then Return toks
            Dim source As String = Render(toks.Skip(selectAt))
            Dim names As New List(Of String)
            Using cmd As SqliteCommand = Command(source)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To r.FieldCount - 1
                        names.Add("[" & r.GetName(i) & "]")
                    Next
                End Using
            End Using
            Dim list As String = String.Join(", ", names)
            Return Tokenize("INSERT INTO " & toks(target).Text & " (" & list & ") SELECT " & list & " FROM (" & source & ")")
        End Function

        ''' <summary>
        ''' UPDATE: SET columns lose their table; UPDATE A JOIN B ON c SET T.x = v WHERE w becomes
        ''' UPDATE T SET x = v FROM (the other sources, joined as they were) WHERE (c) AND (w).
        ''' </summary>
        Private Function RewriteUpdate(ByVal toks As List(Of Tok)) As List(Of Tok)
            Dim setAt As Integer = TopLevelWord(toks, 0, "SET")
            Dim whereAt As Integer = TopLevelWord(toks, setAt + 1, "WHERE")
            Dim source As List(Of Tok) = toks.GetRange(NextSig(toks, 0) + 1, setAt - NextSig(toks, 0) - 1)
            Dim assignEnd As Integer = If(whereAt < 0, toks.Count, whereAt)
            Dim qualifier As String = Nothing
            Dim assigns As New List(Of List(Of Tok))
            For Each part As List(Of Tok) In SplitTopLevel(toks.GetRange(setAt + 1, assignEnd - setAt - 1))
                Dim a As Integer = NextSig(part, 0), dot As Integer = NextSig(part, a + 1)
                If dot < part.Count AndAlso part(dot).IsSym(".") Then
                    If qualifier Is Nothing Then qualifier = part(a).Bare
                    part.RemoveRange(a, NextSig(part, dot + 1) - a)
                End If
                assigns.Add(part)
            Next
            Dim where As String = If(whereAt < 0, "", Render(toks.Skip(whereAt + 1)).Trim())
            Dim items As New List(Of Source)
            Dim targetAt As Integer = 0
            Dim target As String = Render(source).Trim()
            If source.Any(Function(t) t.IsWord("JOIN")) Then
                ParseJoin(source, 0, source.Count, items)
                If qualifier IsNot Nothing Then targetAt = Math.Max(0, items.FindIndex(Function(s) String.Equals(s.Name, qualifier, StringComparison.OrdinalIgnoreCase)))
                target = items(targetAt).Text
            End If
            ' Jet rounds a value stored into a whole-number column; SQLite would keep the fraction.
            Dim whole As HashSet(Of String) = WholeNumberColumns(target)
            Dim setClause As String = " SET " & String.Join(", ", assigns.Select(Function(p)
                Dim eq As Integer = p.FindIndex(Function(t) t.IsSym("="))
                Dim column As String = Render(p.Take(eq)).Trim()
                Dim value As String = Render(p.Skip(eq + 1)).Trim()
                Return column & " = " & If(whole.Contains(column.Trim("["c, "]"c)), "CAST(round(" & value & ") AS INTEGER)", value)
            End Function))
            If items.Count = 0 Then Return Tokenize("UPDATE " & target & setClause & If(where = "", "", " WHERE " & where))

            Dim conditions As New List(Of String)
            Dim from As New StringBuilder
            For k As Integer = 0 To items.Count - 1
                If k = targetAt Then
                    If k > 0 Then conditions.Add("(" & items(k).Condition & ")")
                ElseIf from.Length = 0 Then
                    from.Append(items(k).Text)
                    If k > 0 Then conditions.Add("(" & items(k).Condition & ")")
                Else
                    from.Append(" " & items(k).Join & " " & items(k).Text & " ON " & items(k).Condition)
                End If
            Next
            If where <> "" Then conditions.Add("(" & where & ")")
            Return Tokenize("UPDATE " & target & setClause & " FROM " & from.ToString() & If(conditions.Count = 0, "", " WHERE " & String.Join(" AND ", conditions)))
        End Function

        Private Function WholeNumberColumns(ByVal table As String) As HashSet(Of String)
            Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New SqliteCommand("PRAGMA table_info(" & table & ")", m_db)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim t As Type = ClrType(Convert.ToString(r("type"), Inv))
                        If t Is GetType(Integer) OrElse t Is GetType(Short) OrElse t Is GetType(Byte) Then names.Add(CStr(r("name")))
                    End While
                End Using
            End Using
            Return names
        End Function

        ''' <summary>One table or derived table of a join, with how it was joined to those before it.</summary>
        Private Class Source
            Public Text As String
            Public Name As String
            Public Join As String
            Public Condition As String
        End Class

        Private Shared ReadOnly JoinWords As String() = {"INNER", "LEFT", "RIGHT", "OUTER", "JOIN"}

        ''' <summary>Flattens the join in toks(start..stop-1), nested groups included, into items.</summary>
        Private Shared Sub ParseJoin(ByVal toks As List(Of Tok), ByVal start As Integer, ByVal [stop] As Integer, ByVal items As List(Of Source))
            Dim i As Integer = NextSig(toks, start)
            Dim joinWord As String = Nothing
            While i < [stop]
                If toks(i).IsSym("(") AndAlso Not toks(NextSig(toks, i + 1)).IsWord("SELECT") Then
                    ' A parenthesised join: its sources join in order, the first as the group would.
                    Dim close As Integer = MatchParen(toks, i), before As Integer = items.Count
                    ParseJoin(toks, i + 1, close, items)
                    items(before).Join = joinWord
                    i = NextSig(toks, close + 1)
                Else
                    Dim item As New Source With {.Join = joinWord}
                    Dim itemStart As Integer = i
                    i = NextSig(toks, If(toks(i).IsSym("("), MatchParen(toks, i), i) + 1)
                    item.Name = toks(PrevSig(toks, i - 1)).Bare
                    If i < [stop] AndAlso toks(i).IsWord("AS") Then
                        i = NextSig(toks, i + 1)
                        item.Name = toks(i).Bare
                        i = NextSig(toks, i + 1)
                    End If
                    item.Text = Render(toks.GetRange(itemStart, PrevSig(toks, i - 1) - itemStart + 1))
                    items.Add(item)
                End If
                If i < [stop] AndAlso toks(i).IsWord("ON") Then
                    Dim condStart As Integer = i + 1, depth As Integer = 0
                    While i < [stop] AndAlso Not (depth = 0 AndAlso toks(i).IsWord(JoinWords))
                        If toks(i).IsSym("(") Then depth += 1
                        If toks(i).IsSym(")") Then depth -= 1
                        i += 1
                    End While
                    items(items.Count - 1).Condition = Render(toks.GetRange(condStart, i - condStart)).Trim()
                End If
                joinWord = Nothing
                While i < [stop] AndAlso toks(i).IsWord(JoinWords)
                    joinWord = If(joinWord Is Nothing, "", joinWord & " ") & toks(i).Text.ToUpperInvariant()
                    i = NextSig(toks, i + 1)
                End While
            End While
        End Sub

#End Region

#Region "Types"

        ''' <summary>A Jet or .NET type name as an SQLite column type that reads back as that type.</summary>
        Private Shared Function DdlType(ByVal name As String) As String
            Select Case name.Split(" "c, "("c)(0).ToUpperInvariant()
                Case "STRING", "TEXT", "MEMO", "CHAR", "VARCHAR" : Return "TEXT COLLATE NOCASE"
                Case "YESNO", "BIT", "BOOLEAN", "LOGICAL" : Return "BOOLEAN"
                ' COUNTER becomes a plain INTEGER, so new rows get no number of their own unless
                ' the column is also the table's INTEGER PRIMARY KEY. In Jet, a COUNTER column
                ' numbers each inserted row itself.
                Case "INTEGER", "LONG", "INT", "INT32", "INT64", "COUNTER" : Return "INTEGER"
                Case "INT16", "SHORT", "SMALLINT" : Return "SMALLINT"
                Case "BYTE", "TINYINT" : Return "TINYINT"
                Case "SINGLE", "REAL" : Return "SINGLE"
                Case "DOUBLE", "FLOAT", "NUMERIC", "NUMBER" : Return "DOUBLE"
                Case "DATETIME", "DATE" : Return "DATETIME"
                Case "DECIMAL", "CURRENCY" : Return "DECIMAL"
                Case "GUID" : Return "GUID"
                Case "OBJECT", "BLOB", "BYTE[]" : Return "BLOB"
                Case Else : Return name
            End Select
        End Function

        Private Shared Function ClrType(ByVal declared As String) As Type
            Select Case DdlType(If(declared, ""))
                Case "TEXT COLLATE NOCASE" : Return GetType(String)
                Case "BOOLEAN" : Return GetType(Boolean)
                Case "INTEGER" : Return GetType(Integer)
                Case "SMALLINT" : Return GetType(Short)
                Case "TINYINT" : Return GetType(Byte)
                Case "SINGLE" : Return GetType(Single)
                Case "DOUBLE" : Return GetType(Double)
                Case "DATETIME" : Return GetType(DateTime)
                Case "DECIMAL" : Return GetType(Decimal)
                Case "GUID" : Return GetType(Guid)
                Case "BLOB" : Return GetType(Byte())
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>The type of an expression column: whole numbers are Integer, any fraction Double.</summary>
        Private Shared Function InferType(ByVal values As IEnumerable(Of Object)) As Type
            Dim kinds As New HashSet(Of Type)
            For Each v As Object In values
                If v Is Nothing OrElse IsDBNull(v) Then Continue For
                If TypeOf v Is Long OrElse TypeOf v Is Integer Then
                    kinds.Add(If(CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue, GetType(Integer), GetType(Long)))
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                    kinds.Add(GetType(Double))
                Else
                    kinds.Add(v.GetType())
                End If
            Next
            For Each t As Type In {GetType(Double), GetType(Long), GetType(Integer)}
                If kinds.Contains(t) AndAlso kinds.All(Function(k) k Is GetType(Double) OrElse k Is GetType(Long) OrElse k Is GetType(Integer)) Then Return t
            Next
            Return If(kinds.Count = 1, kinds.First(), GetType(String))
        End Function

        Private Shared Function ToClr(ByVal value As Object, ByVal type As Type) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            If type.IsInstanceOfType(value) Then Return value
            If type Is GetType(Boolean) AndAlso Not TypeOf value Is String Then Return Convert.ToDouble(value, Inv) <> 0
            If type Is GetType(DateTime) Then Return DateTime.Parse(Convert.ToString(value, Inv), Inv)
            If type Is GetType(Guid) Then Return New Guid(Convert.ToString(value, Inv))
            If type Is GetType(Integer) OrElse type Is GetType(Short) OrElse type Is GetType(Byte) OrElse type Is GetType(Long) Then
                Return Convert.ChangeType(Math.Round(Convert.ToDouble(value, Inv)), type, Inv)
            End If
            Return Convert.ChangeType(value, type, Inv)
        End Function

        ''' <summary>Values as SQLite stores them: Yes/No as 1/0, dates as yyyy-MM-dd HH:mm:ss text.</summary>
        Private Shared Function ToSqlite(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            ' True is stored as 1 here, while Jet stores a true Yes/No value as -1. Raw arithmetic
            ' on such a column therefore differs in sign. For example, Sum over three true rows
            ' gives 3 here and -3 in Jet.
            If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
            If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", Inv)
            If TypeOf value Is Single Then Return Double.Parse(CSng(value).ToString("R", Inv), Inv)
            ' Decimal values become Double, so digits beyond Double's precision are lost. Jet
            ' keeps Decimal and Currency values exact.
            If TypeOf value Is Decimal Then Return CDbl(value)
            Return value
        End Function

#End Region

#Region "Text files"

        ''' <summary>
        ''' Loads a CSV file whose first row names the columns into a temporary table. Each column's
        ''' type is what all its values read as: whole numbers, numbers, m/d/yyyy dates or text.
        ''' </summary>
        Private Function LoadCsv(ByVal file As String) As String
            ' The Jet text driver takes column names and types from a schema.ini file in the
            ' folder when one exists, and otherwise guesses types from the leading rows. Here no
            ' schema.ini is read and every row counts. A single non-numeric value anywhere in a
            ' column therefore makes the whole column text.
            Dim lines As List(Of String()) = IO.File.ReadAllLines(file).Where(Function(l) l.Trim() <> "").Select(AddressOf SplitCsv).ToList()
            Dim header As String() = lines(0)
            Dim types(header.Length - 1) As String
            For c As Integer = 0 To header.Length - 1
                Dim column As Integer = c
                Dim values As List(Of String) = lines.Skip(1).Select(Function(r) If(column < r.Length, r(column).Trim(), "")).Where(Function(v) v <> "").ToList()
                Dim n As Long, d As Double, t As DateTime
                If values.Count = 0 Then
                    types(c) = "TEXT COLLATE NOCASE"
                ElseIf values.All(Function(v) Long.TryParse(v, NumberStyles.Integer, Inv, n)) Then
                    types(c) = "INTEGER"
                ElseIf values.All(Function(v) Double.TryParse(v, NumberStyles.Float, Inv, d)) Then
                    types(c) = "DOUBLE"
                ElseIf values.All(Function(v) DateTime.TryParseExact(v, JetDates, Inv, DateTimeStyles.None, t)) Then
                    types(c) = "DATETIME"
                Else
                    types(c) = "TEXT COLLATE NOCASE"
                End If
            Next
            Dim table As String = "csv_" & (m_temps.Count + 1)
            Run("CREATE TEMP TABLE " & table & " (" & String.Join(", ", header.Select(Function(h, c) "[" & h.Trim() & "] " & types(c))) & ")")
            m_temps.Add(table)
            Dim insert As String = "INSERT INTO temp." & table & " VALUES (" & String.Join(", ", header.Select(Function(h) "?")) & ")"
            For Each row As String() In lines.Skip(1)
                Dim values(header.Length - 1) As Object
                For c As Integer = 0 To header.Length - 1
                    Dim v As String = If(c < row.Length, row(c).Trim(), "")
                    If v = "" Then
                        values(c) = DBNull.Value
                    ElseIf types(c) = "INTEGER" Then
                        values(c) = Long.Parse(v, Inv)
                    ElseIf types(c) = "DOUBLE" Then
                        values(c) = Double.Parse(v, Inv)
                    ElseIf types(c) = "DATETIME" Then
                        values(c) = DateTime.ParseExact(v, JetDates, Inv, DateTimeStyles.None).ToString("yyyy-MM-dd HH:mm:ss", Inv)
                    Else
                        values(c) = v
                    End If
                Next
                Run(insert, values)
            Next
            Return table
        End Function

        Private Shared Function SplitCsv(ByVal line As String) As String()
            Dim fields As New List(Of String), field As New StringBuilder, quoted As Boolean = False
            For i As Integer = 0 To line.Length - 1
                Dim c As Char = line(i)
                If quoted Then
                    If c = """"c AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                        field.Append(c)
                        i += 1
                    ElseIf c = """"c Then
                        quoted = False
                    Else
                        field.Append(c)
                    End If
                ElseIf c = """"c Then
                    quoted = True
                ElseIf c = ","c Then
                    fields.Add(field.ToString())
                    field.Clear()
                Else
                    field.Append(c)
                End If
            Next
            fields.Add(field.ToString())
            Return fields.ToArray()
        End Function

#End Region
    End Class

    ''' <summary>Jet's Val(): the number at the start of the text; whole numbers come back as integers.</summary>
    <SqliteFunction(Name:="Val", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class ValFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Dim d As Double = Conversion.Val(Convert.ToString(args(0), CultureInfo.InvariantCulture))
            ' Jet's Val always returns a Double. Here a whole result comes back as a Long, for
            ' example Val('42abc') gives 42 as a Long, and only a result with a fraction stays a
            ' Double.
            If d = Math.Floor(d) AndAlso Math.Abs(d) < Long.MaxValue Then Return CLng(d)
            Return d
        End Function
    End Class

    ''' <summary>Jet's First() aggregate: the value of the first row of the group.</summary>
    <SqliteFunction(Name:="First", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Friend NotInheritable Class FirstFunction
        Inherits SqliteFunction

        Public Overrides Sub [Step](ByVal args() As Object, ByVal stepNumber As Integer, ByRef contextData As Object)
            If stepNumber = 1 Then contextData = args(0)
        End Sub

        Public Overrides Function Final(ByVal contextData As Object) As Object
            Return contextData
        End Function
    End Class
End Namespace
