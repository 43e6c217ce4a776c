' Stand-in for SQL Server, part 2: the rewrites SQLite needs to run the SQL the library sends as
' it is written: T-SQL (TOP, UPDATE ... SET ... FROM ... JOIN) and the Access forms (#date#,
' UPDATE ... INNER JOIN ... SET, saved queries read through their tables). Dates are stored as
' ISO text, so that they compare in order.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Module Dialect
    Public Const StoredFormat As String = "yyyy-MM-dd HH:mm:ss"
    Private ReadOnly ClientDate As New Regex("^\d{1,2}[-/.]\d{1,2}[-/.]\d{4}( \d{1,2}:\d{2}(:\d{2})?( ?[AaPp]\.?[Mm]\.?)?)?$")
    Private ReadOnly IsoDate As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2})?(\.\d+)?$")
    Private ReadOnly Top As New Regex("^(\s*select\s+)top\s+(\d+)\s+", RegexOptions.IgnoreCase)
    Private ReadOnly AccessUpdate As New Regex("^\s*update\s+(\w+)\s+inner\s+join\s+(\w+)\s+on\s+(.+?)\s+set\s+(.+?)(\s+where\s+(.+))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly TsqlUpdate As New Regex("^\s*update\s+(\w+)\s+set\s+(.+?)\s+from\s+(\w+)\s+inner\s+join\s+(\w+)\s+on\s+(.+?)(\s+where\s+(.+))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly QualifiedTarget As New Regex("(^|,)\s*\w+\.(\w+)\s*=")

    ''' <summary>A date as it is stored.</summary>
    Public Function ToStored(ByVal d As Date) As String
        Return d.ToString(StoredFormat, CultureInfo.InvariantCulture)
    End Function

    Public Function ParseStored(ByVal s As String) As Date
        Return Date.Parse(s, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A client's date text, read the way the client's culture writes it.</summary>
    Private Function FromClient(ByVal s As String) As String
        Dim d As Date
        If Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return ToStored(d)
        Return Nothing
    End Function

    ''' <summary>Rewrites one batch; statements are split on ";" outside quotes.</summary>
    Public Function Rewrite(ByVal sql As String, ByVal views As IDictionary(Of String, String)) As String
        Dim parts = SplitStatements(Literals(sql))
        Return String.Join(";" & vbLf, parts.Select(Function(p) Statement(p, views)))
    End Function

    ''' <summary>#date# and quoted client dates become quoted ISO text.</summary>
    Private Function Literals(ByVal sql As String) As String
        Dim out As New StringBuilder
        Dim i = 0
        Do While i < sql.Length
            Dim c = sql(i)
            If c = "'"c Then
                Dim j = i + 1
                Do While j < sql.Length
                    If sql(j) = "'"c Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then j += 2 : Continue Do
                        Exit Do
                    End If
                    j += 1
                Loop
                Dim text = sql.Substring(i + 1, Math.Min(j, sql.Length) - i - 1)
                Dim stored As String = Nothing
                If ClientDate.IsMatch(text) Then stored = FromClient(text)
                If IsoDate.IsMatch(text) Then stored = ToStored(ParseStored(text))
                out.Append("'" & If(stored, text) & "'")
                i = j + 1
            ElseIf c = "["c Then
                Dim j = sql.IndexOf("]"c, i)
                If j < 0 Then j = sql.Length - 1
                out.Append(sql, i, j - i + 1)
                i = j + 1
            ElseIf c = "#"c AndAlso sql.IndexOf("#"c, i + 1) > i Then
                Dim j = sql.IndexOf("#"c, i + 1)
                Dim stored = FromClient(sql.Substring(i + 1, j - i - 1))
                out.Append("'" & If(stored, sql.Substring(i + 1, j - i - 1)) & "'")
                i = j + 1
            Else
                out.Append(c)
                i += 1
            End If
        Loop
        Return out.ToString()
    End Function

    Private Function SplitStatements(ByVal sql As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim start = 0, quoted = False
        For i As Integer = 0 To sql.Length - 1
            If sql(i) = "'"c Then quoted = Not quoted
            If sql(i) = ";"c AndAlso Not quoted Then
                parts.Add(sql.Substring(start, i - start))
                start = i + 1
            End If
        Next
        parts.Add(sql.Substring(start))
        Return parts.Where(Function(p) p.Trim() <> "").ToList()
    End Function

    Private Function Statement(ByVal sql As String, ByVal views As IDictionary(Of String, String)) As String
        Dim m = Top.Match(sql)
        If m.Success Then sql = m.Groups(1).Value & sql.Substring(m.Length).TrimEnd() & " LIMIT " & m.Groups(2).Value

        m = AccessUpdate.Match(sql)
        If m.Success Then
            Return JoinedUpdate(m.Groups(1).Value, m.Groups(4).Value, m.Groups(2).Value, m.Groups(3).Value, m.Groups(6).Value)
        End If
        m = TsqlUpdate.Match(sql)
        If m.Success Then
            Dim target = m.Groups(1).Value
            Dim other = If(String.Equals(m.Groups(3).Value, target, StringComparison.OrdinalIgnoreCase), m.Groups(4).Value, m.Groups(3).Value)
            Return JoinedUpdate(target, m.Groups(2).Value, other, m.Groups(5).Value, m.Groups(7).Value)
        End If

        ' An Access saved query read through its tables' names: the query's join takes its place.
        For Each view In views
            Dim from As New Regex("\bfrom\s*(\(\s*" & view.Key & "\s*\)|" & view.Key & "\b)", RegexOptions.IgnoreCase)
            If from.IsMatch(sql) Then sql = from.Replace(sql, "FROM (" & view.Value & ")", 1)
        Next
        Return sql
    End Function

    ''' <summary>UPDATE target SET ... FROM other WHERE (join) AND (filter), as SQLite takes it.</summary>
    Private Function JoinedUpdate(ByVal target As String, ByVal assignments As String, ByVal other As String, ByVal joinOn As String, ByVal filter As String) As String
        Dim sets = QualifiedTarget.Replace(assignments, "$1 $2 =")
        Dim where = "(" & joinOn & ")" & If(filter = "", "", " AND (" & filter & ")")
        Return "UPDATE " & target & " SET " & sets & " FROM " & other & " WHERE " & where
    End Function
End Module
