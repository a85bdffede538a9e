' Stand-in for SQL Server for BeldaVia: turns the T-SQL the project sends into SQLite statements
' and runs them through Mono.Data.Sqlite.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>A result column, typed as SQL Server would type it.</summary>
Public Class ColumnInfo
    Public Name As String
    ''' <summary>int, bit, dec, flt, dtm, str or bin.</summary>
    Public Kind As String
    ''' <summary>Bytes for int, characters for str (-1 = MAX).</summary>
    Public Size As Integer
    Public Precision As Integer
    Public Scale As Integer
End Class

''' <summary>One statement's outcome: a result set (Columns is set) and/or a row count.</summary>
Public Class StatementResult
    Public Columns As List(Of ColumnInfo)
    Public Rows As New List(Of Object())
    Public RowCount As Long
    ''' <summary>TDS CurCmd: &amp;HC1 select, &amp;HC3 insert, &amp;HC4 delete, &amp;HC5 update, 0 none (no count).</summary>
    Public CurCmd As Integer
End Class

''' <summary>One client's SQLite connection and the T-SQL translation.</summary>
Public Class SqlEngine
    Private Const RX As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Shared ReadOnly Starters As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "TRUNCATE", "DBCC", "ALTER", "CREATE", "DROP", "SET", "USE"}
    Private ReadOnly _con As SqliteConnection
    Private _bInTransaction As Boolean

    ''' <summary>Opens the SQLite file (Nothing: an empty in-memory database).</summary>
    Public Sub New(sPath As String)
        _con = New SqliteConnection(If(sPath Is Nothing, "Data Source=:memory:;Version=3", "Data Source=" & sPath & ";Version=3;FailIfMissing=True"))
        _con.Open()
        ' A writer blocked by another connection's lock gives up after 60 seconds here, unlike SQL
        ' Server, whose default lock timeout waits without limit.
        NonQuery("PRAGMA busy_timeout = 60000")
    End Sub

    ''' <summary>Closes the SQLite connection.</summary>
    Public Sub Close()
        _con.Close()
    End Sub

    ''' <summary>(Re)creates a database file from a T-SQL script of GO-separated batches.</summary>
    Public Shared Sub CreateDatabase(sPath As String, sScript As String)
        Dim deleteFiles = Sub()
                              For Each sSuffix As String In {"", "-wal", "-shm", "-journal"}
                                  If File.Exists(sPath & sSuffix) Then File.Delete(sPath & sSuffix)
                              Next
                          End Sub
        deleteFiles()
        Using con As New SqliteConnection("Data Source=" & sPath & ";Version=3")
            con.Open()
            Using cmd As SqliteCommand = con.CreateCommand()
                cmd.CommandText = "PRAGMA journal_mode = WAL"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim engine As New SqlEngine(sPath)
        Try
            engine.Begin()
            For Each sBatch As String In Regex.Split(sScript, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    engine.Execute(sBatch, Nothing, New List(Of StatementResult))
                Catch ex As Exception
                    Throw New Exception(CleanMessage(ex) & " in batch: " & sBatch.Trim(), ex)
                End Try
            Next
            engine.Commit()
            engine.Close()
        Catch
            engine.Close()
            deleteFiles()
            Throw
        End Try
    End Sub

    ''' <summary>Starts a transaction (write lock taken at once, so concurrent writers wait).</summary>
    Public Sub Begin()
        ' BEGIN IMMEDIATE locks the whole database file for writing, so one open transaction
        ' blocks every other writer, unlike SQL Server's row and page locks.
        NonQuery("BEGIN IMMEDIATE")
        _bInTransaction = True
    End Sub

    ''' <summary>Commits the open transaction.</summary>
    Public Sub Commit()
        If _bInTransaction Then NonQuery("COMMIT")
        _bInTransaction = False
    End Sub

    ''' <summary>Rolls back the open transaction, if any.</summary>
    Public Sub Rollback()
        If _bInTransaction Then NonQuery("ROLLBACK")
        _bInTransaction = False
    End Sub

    ''' <summary>Runs a T-SQL batch; each statement's outcome is added to results before the next runs.</summary>
    Public Sub Execute(sSql As String, params As Dictionary(Of String, Object), results As List(Of StatementResult))
        Dim lstLits As New List(Of String)
        For Each sStmt As String In SplitStatements(Mask(sSql, lstLits))
            results.Add(RunStatement(sStmt, lstLits, params))
        Next
    End Sub

    ''' <summary>The SQL Server error number closest to a SQLite failure.</summary>
    Public Shared Function ErrorNumber(ex As Exception) As Integer
        Dim sMsg As String = ex.Message
        If sMsg.Contains("no such table") Then Return 208
        If sMsg.Contains("no such column") Then Return 207
        If sMsg.Contains("syntax error") Then Return 102
        If sMsg.Contains("UNIQUE constraint") Then Return 2627
        If sMsg.Contains("NOT NULL constraint") Then Return 515
        ' Any failure not matched above is reported as 50000 here, whereas SQL Server raises its
        ' own specific error number.
        Return 50000
    End Function

    ''' <summary>The message without SQLite's "SQLite error" heading line.</summary>
    Public Shared Function CleanMessage(ex As Exception) As String
        Dim sLines As String() = ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Return If(sLines.Length > 1 AndAlso sLines(0).StartsWith("SQLite error"), String.Join(" ", sLines.Skip(1)), String.Join(" ", sLines))
    End Function

    ' Literals become \x01n\x02 so that nothing below touches them; comments and N prefixes go, dbo. goes.
    Private Shared Function Mask(sSql As String, lstLits As List(Of String)) As String
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        While i < sSql.Length
            Dim c As Char = sSql(i)
            If c = "'"c Then
                Dim j As Integer = i + 1
                While j < sSql.Length
                    If sSql(j) = "'"c Then
                        If j + 1 < sSql.Length AndAlso sSql(j + 1) = "'"c Then j += 2 : Continue While
                        Exit While
                    End If
                    j += 1
                End While
                j = Math.Min(j, sSql.Length - 1)
                If sb.Length > 0 AndAlso Char.ToUpperInvariant(sb(sb.Length - 1)) = "N"c AndAlso (sb.Length = 1 OrElse Not IsWordChar(sb(sb.Length - 2))) Then sb.Length -= 1
                lstLits.Add(sSql.Substring(i, j - i + 1))
                sb.Append(ChrW(1)).Append(lstLits.Count - 1).Append(ChrW(2))
                i = j + 1
            ElseIf c = "-"c AndAlso i + 1 < sSql.Length AndAlso sSql(i + 1) = "-"c Then
                Dim j As Integer = sSql.IndexOf(vbLf, i)
                i = If(j < 0, sSql.Length, j)
            ElseIf c = "/"c AndAlso i + 1 < sSql.Length AndAlso sSql(i + 1) = "*"c Then
                Dim j As Integer = sSql.IndexOf("*/", i + 2)
                i = If(j < 0, sSql.Length, j + 2)
                sb.Append(" "c)
            ElseIf c = "["c Then
                Dim j As Integer = sSql.IndexOf("]"c, i)
                If j < 0 Then j = sSql.Length - 1
                sb.Append(sSql, i, j - i + 1)
                i = j + 1
            Else
                sb.Append(c)
                i += 1
            End If
        End While
        Return Regex.Replace(sb.ToString(), "(\[dbo\]|\bdbo)\s*\.\s*", "", RX)
    End Function

    Private Shared Function Unmask(s As String, lstLits As List(Of String)) As String
        Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(2), Function(m) lstLits(CInt(m.Groups(1).Value)))
    End Function

    Private Shared Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c
    End Function

    ' Splits at ';' and at statement keywords outside brackets and parentheses (T-SQL needs no separators).
    Private Shared Function SplitStatements(sCode As String) As List(Of String)
        Dim lst As New List(Of String)
        Dim iStart As Integer = 0, iDepth As Integer = 0, i As Integer = 0
        Dim sFirst As String = Nothing, sPrev As String = Nothing
        Dim bValues As Boolean = False, bSet As Boolean = False
        Dim cut = Sub(iAt As Integer)
                      Dim s As String = sCode.Substring(iStart, iAt - iStart).Trim()
                      If s.Length > 0 Then lst.Add(s)
                      iStart = iAt : sFirst = Nothing : sPrev = Nothing : bValues = False : bSet = False
                  End Sub
        While i < sCode.Length
            Dim c As Char = sCode(i)
            If c = "["c Then
                Dim j As Integer = sCode.IndexOf("]"c, i)
                i = If(j < 0, sCode.Length, j + 1)
                Continue While
            ElseIf c = "("c Then
                iDepth += 1
            ElseIf c = ")"c Then
                iDepth -= 1
            ElseIf c = ";"c AndAlso iDepth = 0 Then
                cut(i)
                iStart = i + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j As Integer = i
                While j < sCode.Length AndAlso IsWordChar(sCode(j))
                    j += 1
                End While
                If iDepth = 0 Then
                    Dim w As String = sCode.Substring(i, j - i).ToUpperInvariant()
                    If sFirst IsNot Nothing AndAlso StartsStatement(w, sFirst, sPrev, bValues, bSet) Then cut(i)
                    If sFirst Is Nothing Then sFirst = w
                    If w = "VALUES" Then bValues = True
                    If w = "SET" Then bSet = True
                    sPrev = w
                End If
                i = j
                Continue While
            End If
            i += 1
        End While
        cut(sCode.Length)
        Return lst
    End Function

    Private Shared Function StartsStatement(w As String, sFirst As String, sPrev As String, bValues As Boolean, bSet As Boolean) As Boolean
        If Not Starters.Contains(w) Then Return False
        Select Case w
            Case "SELECT"
                Return Not {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(sPrev) AndAlso sFirst <> "CREATE" AndAlso Not (sFirst = "INSERT" AndAlso Not bValues)
            Case "DELETE", "UPDATE"
                Return sPrev <> "ON"
            Case "SET"
                Return sPrev <> "DELETE" AndAlso sPrev <> "UPDATE" AndAlso Not (sFirst = "UPDATE" AndAlso Not bSet)
            Case "DROP"
                Return sFirst <> "ALTER"
        End Select
        Return True
    End Function

    Private Function RunStatement(s As String, lstLits As List(Of String), params As Dictionary(Of String, Object)) As StatementResult
        Dim sFirst As String = Regex.Match(s, "^\w+").Value.ToUpperInvariant()
        Select Case sFirst
            Case "TRUNCATE"
                Dim sTable As String = TableName(Regex.Match(s, "\bTABLE\s+(\S+)", RX).Groups(1).Value, lstLits)
                Run("DELETE FROM [" & sTable & "]", Nothing, 0)
                SetSequence(sTable, Nothing)
                Return New StatementResult
            Case "DBCC"
                Dim m As Match = Regex.Match(s, "CHECKIDENT\s*\(\s*([^,\s]+)\s*,\s*RESEED\s*,\s*(-?\d+)", RX)
                ' DBCC commands other than CHECKIDENT with RESEED and a literal number succeed
                ' here without doing anything.
                If m.Success Then SetSequence(TableName(m.Groups(1).Value, lstLits), CLng(m.Groups(2).Value))
                Return New StatementResult
            Case "SET", "USE"
                ' SET options and USE are accepted and ignored here, unlike SQL Server, where they
                ' change session settings or the current database.
                Return New StatementResult
            Case "ALTER"
                ' ALTER statements naming a constraint succeed without effect here, so such
                ' constraints are not enforced, unlike SQL Server.
                If Regex.IsMatch(s, "\bCONSTRAINT\b", RX) Then Return New StatementResult
            Case "CREATE"
                If Regex.IsMatch(s, "^CREATE\s+TABLE\b", RX) Then s = CreateTable(s)
            Case "INSERT"
                s = Regex.Replace(s, "^INSERT\s+(?!INTO\b)", "INSERT INTO ", RX)
            Case "DELETE"
                s = Regex.Replace(s, "^DELETE\s+(?!FROM\b)", "DELETE FROM ", RX)
            Case "SELECT"
                Dim m As Match = Regex.Match(s, "^(SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?", RX)
                ' Only a literal TOP right after SELECT or SELECT DISTINCT becomes LIMIT; TOP with
                ' a variable, in a subquery, UPDATE or DELETE stays and fails in SQLite, though
                ' SQL Server accepts it.
                If m.Success Then s = m.Groups(1).Value & s.Substring(m.Length) & " LIMIT " & m.Groups(2).Value
        End Select
        s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", RX)
        s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", RX)
        ' SQLite LENGTH counts trailing spaces, unlike SQL Server LEN, so LEN('ab  ') gives 4 here
        ' instead of 2.
        s = Regex.Replace(s, "\bLEN\s*\(", "LENGTH(", RX)
        s = Regex.Replace(s, "\bIDENT_CURRENT\s*\(([^)]*)\)", "IFNULL((SELECT seq FROM sqlite_sequence WHERE name = $1 COLLATE NOCASE), 1)", RX)
        Dim iCmd As Integer = 0
        Select Case sFirst
            Case "SELECT" : iCmd = &HC1
            Case "INSERT" : iCmd = &HC3
            Case "DELETE" : iCmd = &HC4
            Case "UPDATE" : iCmd = &HC5
        End Select
        Return Run(Unmask(s, lstLits), params, iCmd)
    End Function

    Private Shared Function TableName(sToken As String, lstLits As List(Of String)) As String
        Dim s As String = Unmask(sToken, lstLits).Trim("'"c, " "c).Replace("[", "").Replace("]", "")
        Return Regex.Replace(s, "^dbo\.", "", RX)
    End Function

    ' Identity (seed 1): sqlite_sequence holds the last value; no row means the next id is 1.
    Private Sub SetSequence(sTable As String, lSeq As Long?)
        If CLng(Run("SELECT COUNT(*) FROM sqlite_master WHERE name = 'sqlite_sequence'", Nothing, 0).Rows(0)(0)) = 0 Then Return
        Dim p As New Dictionary(Of String, Object) From {{"@t", sTable}, {"@s", lSeq.GetValueOrDefault()}}
        Run("DELETE FROM sqlite_sequence WHERE name = @t COLLATE NOCASE", p, 0)
        If lSeq.HasValue Then Run("INSERT INTO sqlite_sequence (name, seq) SELECT name, @s FROM sqlite_master WHERE type = 'table' AND name = @t COLLATE NOCASE", p, 0)
    End Sub

    ' CREATE TABLE for SQLite: IDENTITY -> INTEGER PRIMARY KEY AUTOINCREMENT, text columns COLLATE NOCASE,
    ' (MAX) -> (-1); the SQL Server type stays as the declared type so that results are typed right.
    Private Shared Function CreateTable(s As String) As String
        Dim iOpen As Integer = s.IndexOf("("c)
        Dim iDepth As Integer = 0, iClose As Integer = -1
        Dim lstItems As New List(Of String)
        Dim iItem As Integer = iOpen + 1
        For i As Integer = iOpen To s.Length - 1
            If s(i) = "("c Then iDepth += 1
            If s(i) = ")"c Then iDepth -= 1
            If (s(i) = ","c AndAlso iDepth = 1) OrElse iDepth = 0 Then
                lstItems.Add(s.Substring(iItem, i - iItem).Trim())
                iItem = i + 1
            End If
            If iDepth = 0 Then iClose = i : Exit For
        Next
        Dim sIdentity As String = Nothing
        Dim lstCols As New List(Of String), lstConstraints As New List(Of String)
        For Each sItem As String In lstItems
            Dim t As String = Regex.Replace(sItem, "\b(NONCLUSTERED|CLUSTERED|NOT\s+FOR\s+REPLICATION)\b|\bWITH\s*\([^)]*\)|\bON\s+\[?PRIMARY\]?", "", RX)
            If Regex.IsMatch(t, "^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK)\b", RX) Then
                lstConstraints.Add(t)
                Continue For
            End If
            Dim m As Match = Regex.Match(t, "^(\[[^\]]+\]|\w+)\s+\[?(\w+)\]?\s*(\([^)]*\))?(.*)$", RX)
            If Not m.Success Then Continue For
            Dim sName As String = m.Groups(1).Value, sType As String = m.Groups(2).Value.ToUpperInvariant()
            Dim sArgs As String = m.Groups(3).Value, sRest As String = m.Groups(4).Value
            If Regex.IsMatch(sRest, "\bIDENTITY\b", RX) Then
                sIdentity = sName.Trim("["c, "]"c)
                ' IDENTITY seed and increment are dropped, so numbering starts at 1 and steps by
                ' 1; a BIGINT identity is declared INTEGER and reported as a 4-byte int until a
                ' value exceeds that range, unlike SQL Server.
                lstCols.Add(sName & " INTEGER PRIMARY KEY AUTOINCREMENT " & Regex.Replace(sRest, "\bIDENTITY\s*(\([^)]*\))?|\bPRIMARY\s+KEY\b", "", RX))
            Else
                If sArgs.ToUpperInvariant().Contains("MAX") Then sArgs = "(-1)"
                sRest = Regex.Replace(sRest, "\bCOLLATE\s+\w+", "", RX)
                ' NOCASE folds only ASCII letters, so accented letters compare case-sensitively
                ' here, unlike SQL Server's case-insensitive collations.
                lstCols.Add(sName & " " & sType & sArgs & If(Regex.IsMatch(sType, "CHAR|TEXT"), " COLLATE NOCASE", "") & " " & sRest)
            End If
        Next
        For Each sCon As String In lstConstraints
            Dim m As Match = Regex.Match(sCon, "\bPRIMARY\s+KEY\s*\(([^)]*)\)", RX)
            If m.Success AndAlso sIdentity IsNot Nothing Then
                If Regex.Replace(m.Groups(1).Value, "[\[\]]|\s(ASC|DESC)\b", "", RX).Trim().Equals(sIdentity, StringComparison.OrdinalIgnoreCase) Then Continue For
                ' Since the identity column takes SQLite's one primary key, another PRIMARY KEY
                ' becomes only UNIQUE, which, unlike SQL Server's primary key, lets NULLs in.
                lstCols.Add(Regex.Replace(sCon, "\bPRIMARY\s+KEY\b", "UNIQUE", RX))
            Else
                lstCols.Add(sCon)
            End If
        Next
        Return s.Substring(0, iOpen) & "(" & String.Join(", ", lstCols) & ")"
    End Function

    Private Sub NonQuery(sSql As String)
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = sSql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Run(sSql As String, params As Dictionary(Of String, Object), iCmd As Integer) As StatementResult
        Dim res As New StatementResult With {.CurCmd = iCmd}
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = sSql
            If params IsNot Nothing Then
                For Each kv As KeyValuePair(Of String, Object) In params
                    cmd.Parameters.AddWithValue(kv.Key, kv.Value)
                Next
            End If
            Using r As SqliteDataReader = cmd.ExecuteReader()
                If r.FieldCount = 0 Then
                    res.RowCount = Math.Max(0, r.RecordsAffected)
                    Return res
                End If
                Dim sNames(r.FieldCount - 1) As String, sDecls(r.FieldCount - 1) As String
                For i As Integer = 0 To r.FieldCount - 1
                    sNames(i) = r.GetName(i)
                    sDecls(i) = If(r.GetDataTypeName(i), String.Empty)
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    For i As Integer = 0 To r.FieldCount - 1
                        Try
                            row(i) = r.GetValue(i)
                        Catch ex As Exception
                            row(i) = DBNull.Value
                        End Try
                    Next
                    res.Rows.Add(row)
                End While
                res.RowCount = res.Rows.Count
                res.Columns = BuildColumns(sNames, sDecls, res.Rows)
            End Using
        End Using
        Return res
    End Function

    ' Types each column from its declared type (or, for expressions, from its values) and converts the values.
    Private Shared Function BuildColumns(sNames As String(), sDecls As String(), rows As List(Of Object())) As List(Of ColumnInfo)
        Dim lst As New List(Of ColumnInfo)
        For i As Integer = 0 To sNames.Length - 1
            Dim iCol As Integer = i
            Dim col As New ColumnInfo With {.Name = sNames(i)}
            Dim m As Match = Regex.Match(sDecls(i).ToUpperInvariant(), "^\s*(\w*)\s*(?:\(\s*(-?\d+)\s*(?:,\s*(\d+))?)?")
            Dim sType As String = m.Groups(1).Value
            Dim iArg1 As Integer = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0)
            If sType = String.Empty Then
                Dim v As Object = rows.Select(Function(r) r(iCol)).FirstOrDefault(Function(x) Not IsDBNull(x))
                ' An expression column is typed from its first non-NULL value, so one with no rows
                ' or only NULLs is reported as INT, whereas SQL Server types it from the
                ' expression.
                sType = If(TypeOf v Is Double, "FLOAT", If(TypeOf v Is String, "NVARCHAR", If(TypeOf v Is Byte(), "VARBINARY", "INT")))
            End If
            If sType.Contains("INT") Then
                col.Kind = "int"
                col.Size = If(sType = "BIGINT", 8, If(sType = "SMALLINT", 2, If(sType = "TINYINT", 1, 4)))
            ElseIf sType = "BIT" Then
                col.Kind = "bit"
            ElseIf {"DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY"}.Contains(sType) Then
                col.Kind = "dec"
                col.Precision = If(iArg1 > 0, iArg1, 18)
                ' MONEY and SMALLMONEY get scale 2 here, whereas SQL Server reports them with 4
                ' decimal places.
                col.Scale = If(m.Groups(3).Success, CInt(m.Groups(3).Value), If(sType.Contains("MONEY"), 2, 0))
            ElseIf {"FLOAT", "REAL", "DOUBLE"}.Contains(sType) Then
                col.Kind = "flt"
            ElseIf sType.StartsWith("DATE") OrElse sType = "SMALLDATETIME" Then
                col.Kind = "dtm"
            ElseIf sType.Contains("BINARY") OrElse sType = "BLOB" OrElse sType = "IMAGE" Then
                col.Kind = "bin"
                col.Size = -1
            Else
                col.Kind = "str"
                col.Size = If(sType.Contains("TEXT"), -1, iArg1)
            End If
            Dim iLongest As Integer = 0
            For Each row As Object() In rows
                If IsDBNull(row(i)) Then Continue For
                Try
                    Select Case col.Kind
                        Case "int"
                            row(i) = Convert.ToInt64(row(i))
                            If CLng(row(i)) > Integer.MaxValue OrElse CLng(row(i)) < Integer.MinValue Then col.Size = 8
                        Case "bit" : row(i) = Convert.ToBoolean(row(i))
                        Case "dec" : row(i) = Convert.ToDecimal(row(i))
                        Case "flt" : row(i) = Convert.ToDouble(row(i))
                        Case "dtm" : row(i) = If(TypeOf row(i) Is DateTime, row(i), DateTime.Parse(CStr(row(i)), CultureInfo.InvariantCulture))
                        Case "str"
                            row(i) = Convert.ToString(row(i), CultureInfo.InvariantCulture)
                            iLongest = Math.Max(iLongest, CStr(row(i)).Length)
                        Case "bin" : If Not TypeOf row(i) Is Byte() Then row(i) = Encoding.UTF8.GetBytes(CStr(row(i)))
                    End Select
                Catch ex As Exception
                    ' Values that do not convert to the column's type silently become NULL here
                    ' instead of raising an error.
                    row(i) = DBNull.Value
                End Try
            Next
            ' A string column's reported size grows to its longest value returned (above 4000
            ' meaning MAX), so it can vary between queries, unlike SQL Server's declared length.
            If col.Kind = "str" AndAlso col.Size <> -1 Then col.Size = If(iLongest > 4000 OrElse col.Size > 4000, -1, Math.Max(1, Math.Max(col.Size, iLongest)))
            lst.Add(col)
        Next
        Return lst
    End Function

End Class
