' Stand-in for SQL Server for BeldaVia: one client connection speaking TDS 7.x (MS-TDS) as far as
' Mono's System.Data.SqlClient needs it, with the work done by SqlEngine.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>Serves one client connection: PRELOGIN, LOGIN7, SQL batches, RPC and transaction requests.</summary>
Public Class TdsSession
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared _lastTransaction As Long
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _sData As String
    Private ReadOnly _out As New MemoryStream
    Private ReadOnly _w As BinaryWriter
    Private _iPacketSize As Integer = 4096
    Private _bPacketId As Byte = 1
    Private _engine As SqlEngine
    Private _lTransaction As Long

    ''' <summary>Takes over an accepted client; sData is the folder of the database files.</summary>
    Public Sub New(client As TcpClient, sData As String)
        _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
        _sData = sData
        _w = New BinaryWriter(_out, Encoding.Unicode)
    End Sub

    ''' <summary>Answers requests until the client disconnects.</summary>
    Public Sub Run()
        Try
            Do
                Dim iType, iStatus As Integer
                Dim msg As Byte() = ReadMessage(iType, iStatus)
                If msg Is Nothing Then Exit Do
                ' A reset-connection status only rolls back an open transaction here. SQL Server
                ' also resets the session's SET options and drops its temporary objects.
                If (iStatus And &H8) <> 0 AndAlso _engine IsNot Nothing Then _engine.Rollback()
                Select Case iType
                    Case 18 : PreLogin()
                    Case 16 : Login(msg)
                    Case 1 : Respond(Encoding.Unicode.GetString(msg, HeadersLength(msg), msg.Length - HeadersLength(msg)), Nothing, False)
                    Case 3 : Rpc(msg)
                    Case 14 : TransactionRequest(msg)
                    ' An attention signal gets its DONE acknowledgement only after the previous
                    ' request has been fully answered, and nothing is cancelled. SQL Server stops
                    ' the batch that is still running.
                    Case 6 : Done(&HFD, &H20, 0, 0)
                    Case Else
                        ErrorToken(50000, 16, "Unsupported TDS packet type " & iType)
                        Done(&HFD, 2, 0, 0)
                End Select
                Flush()
            Loop
        Catch ex As Exception
            If Not TypeOf ex Is IOException AndAlso Not TypeOf ex Is ObjectDisposedException Then Console.Error.WriteLine("session ended: " & ex.ToString())
        Finally
            If _engine IsNot Nothing Then _engine.Close()
            _client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef iType As Integer, ByRef iStatus As Integer) As Byte()
        Dim ms As New MemoryStream
        Dim hdr(7) As Byte
        Dim bFirst As Boolean = True
        Do
            If Not ReadFull(hdr, 8) Then Return Nothing
            iType = hdr(0)
            If bFirst Then iStatus = hdr(1) : bFirst = False
            Dim iLen As Integer = hdr(2) * 256 + hdr(3) - 8
            Dim buf(Math.Max(iLen, 0) - 1) As Byte
            If Not ReadFull(buf, buf.Length) Then Return Nothing
            ms.Write(buf, 0, buf.Length)
            If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte(), iCount As Integer) As Boolean
        Dim iPos As Integer = 0
        While iPos < iCount
            Dim n As Integer = _stream.Read(buf, iPos, iCount - iPos)
            If n <= 0 Then Return False
            iPos += n
        End While
        Return True
    End Function

    ' Sends what was written as tabular-result packets no larger than the packet size.
    Private Sub Flush()
        Dim data As Byte() = _out.ToArray()
        _out.SetLength(0)
        Dim iPos As Integer = 0
        While iPos < data.Length
            Dim n As Integer = Math.Min(_iPacketSize - 8, data.Length - iPos)
            Dim pkt(n + 7) As Byte
            pkt(0) = 4
            pkt(1) = CByte(If(iPos + n >= data.Length, 1, 0))
            pkt(2) = CByte((n + 8) >> 8)
            pkt(3) = CByte((n + 8) And 255)
            pkt(6) = _bPacketId
            _bPacketId = CByte((_bPacketId + 1) And 255)
            Buffer.BlockCopy(data, iPos, pkt, 8, n)
            _stream.Write(pkt, 0, pkt.Length)
            iPos += n
        End While
    End Sub

    Private Shared Function HeadersLength(msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    ''' <summary>
    ''' The client's PRELOGIN options are never read, and the same fixed reply goes out whatever the
    ''' client asks for. SQL Server negotiates encryption and the other options with the client.
    ''' </summary>
    Private Sub PreLogin()
        ' VERSION 15.0.2000, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT = 0, MARS = 0
        _w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                             15, 0, &H7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    ''' <summary>
    ''' Only the database name and packet size are taken from LOGIN7. The user name and password are
    ''' never checked, so any login succeeds when the database file exists. SQL Server authenticates
    ''' every login.
    ''' </summary>
    Private Sub Login(msg As Byte())
        Dim sDatabase As String = LoginString(msg, 68)
        If sDatabase = String.Empty Then sDatabase = "master"
        Dim sPath As String = Program.DatabasePath(_sData, sDatabase)
        ' A master database with no file is still accepted and served by an engine given no path.
        ' Any other missing file is refused with error 4060.
        Dim bMaster As Boolean = sDatabase.Equals("master", StringComparison.OrdinalIgnoreCase) AndAlso Not File.Exists(sPath)
        If Not bMaster AndAlso Not File.Exists(sPath) Then
            ErrorToken(4060, 11, String.Format("Cannot open database ""{0}"" requested by the login. The login failed.", sDatabase))
            Done(&HFD, 2, 0, 0)
            Return
        End If
        _engine = New SqlEngine(If(bMaster, Nothing, sPath))
        Dim iRequested As Integer = BitConverter.ToInt32(msg, 8)
        EnvChange(1, StringValue(sDatabase), StringValue("master"))
        EnvChange(7, ByteValue(Collation), ByteValue(New Byte() {}))
        EnvChange(2, StringValue("us_english"), StringValue(String.Empty))
        Dim body As New MemoryStream
        Dim bw As New BinaryWriter(body, Encoding.Unicode)
        bw.Write(CByte(1))
        bw.Write(New Byte() {msg(7), msg(6), msg(5), msg(4)})
        bw.Write(StringValue("SQL Server stand-in"))
        bw.Write(New Byte() {15, 0, &H7, &HD0})
        Token(&HAD, body.ToArray())
        If iRequested >= 512 AndAlso iRequested <= 32767 Then EnvChange(4, StringValue(CStr(iRequested)), StringValue("4096"))
        Done(&HFD, 0, 0, 0)
        Flush()
        If iRequested >= 512 AndAlso iRequested <= 32767 Then _iPacketSize = iRequested
    End Sub

    Private Shared Function LoginString(msg As Byte(), iAt As Integer) As String
        Return Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, iAt), BitConverter.ToUInt16(msg, iAt + 2) * 2)
    End Function

    ' RPC: sp_executesql (by id 10 or by name) with statement, declarations and named parameters.
    Private Sub Rpc(msg As Byte())
        Dim p As Integer = HeadersLength(msg)
        Dim iNameLen As Integer = BitConverter.ToUInt16(msg, p)
        p += 2
        Dim sProc As String
        If iNameLen = &HFFFF Then
            sProc = If(BitConverter.ToUInt16(msg, p) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(msg, p))
            p += 2
        Else
            sProc = Encoding.Unicode.GetString(msg, p, iNameLen * 2)
            p += iNameLen * 2
        End If
        p += 2
        ' Only sp_executesql runs. Any other procedure name gets error 2812, even though SQL
        ' Server would execute a procedure of that name if it exists.
        If Not sProc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ErrorToken(2812, 16, "Could not find stored procedure '" & sProc & "'.")
            Done(&HFE, 2, 0, 0)
            Return
        End If
        Dim sSql As String = Nothing
        Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim iIndex As Integer = 0
        Try
            While p < msg.Length AndAlso msg(p) <> &H80 AndAlso msg(p) <> &HFF
                Dim iLen As Integer = msg(p)
                Dim sName As String = Encoding.Unicode.GetString(msg, p + 1, iLen * 2)
                p += 1 + iLen * 2 + 1
                Dim value As Object = ReadValue(msg, p)
                ' The second parameter, the declaration list, is skipped. Parameter types
                ' therefore come only from the TYPE_INFO of each value sent, whereas SQL Server
                ' types them by the declarations.
                If iIndex = 0 Then sSql = CStr(value) Else If iIndex > 1 Then params(sName) = value
                iIndex += 1
            End While
        Catch ex As Exception
            ErrorToken(50000, 16, ex.Message)
            Done(&HFE, 2, 0, 0)
            Return
        End Try
        Respond(sSql, params, True)
    End Sub

    ' One RPC parameter value (TYPE_INFO then data), converted for SQLite.
    Private Shared Function ReadValue(d As Byte(), ByRef p As Integer) As Object
        Dim t As Byte = d(p)
        p += 1
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                p += 1
                Dim n As Integer = d(p)
                p += 1
                If n = 0 Then Return DBNull.Value
                Dim v As Object
                Select Case t
                    Case &H26 : v = If(n = 1, CLng(d(p)), If(n = 2, CLng(BitConverter.ToInt16(d, p)), If(n = 4, CLng(BitConverter.ToInt32(d, p)), BitConverter.ToInt64(d, p))))
                    Case &H68 : v = CLng(If(d(p) <> 0, 1, 0))
                    Case &H6D : v = If(n = 4, CDbl(BitConverter.ToSingle(d, p)), BitConverter.ToDouble(d, p))
                    Case &H6E : v = DecimalText(If(n = 4, BitConverter.ToInt32(d, p), (CLng(BitConverter.ToInt32(d, p)) << 32) Or BitConverter.ToUInt32(d, p + 4)) / 10000D)
                    Case &H6F
                        Dim dt As DateTime
                        If n = 4 Then
                            dt = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, p)).AddMinutes(BitConverter.ToUInt16(d, p + 2))
                        Else
                            dt = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, p)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, p + 4) * 10 / 3.0))
                        End If
                        v = DateText(dt)
                    Case Else : v = New Guid(d.Skip(p).Take(16).ToArray()).ToString()
                End Select
                p += n
                Return v
            Case &H6A, &H6C
                Dim iScale As Integer = d(p + 2)
                p += 3
                Dim n As Integer = d(p)
                p += 1
                If n = 0 Then Return DBNull.Value
                Dim mag(11) As Byte
                Array.Copy(d, p + 1, mag, 0, Math.Min(12, n - 1))
                Dim dec As New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), d(p) = 0, CByte(iScale))
                p += n
                Return DecimalText(dec)
            Case &H28, &H2A
                Dim iScale As Integer = 0
                If t = &H2A Then iScale = d(p) : p += 1
                Dim n As Integer = d(p)
                p += 1
                If n = 0 Then Return DBNull.Value
                Dim lTicks As Long = 0
                For k As Integer = n - 4 To 0 Step -1
                    If t = &H2A Then lTicks = (lTicks << 8) Or d(p + k)
                Next
                Dim iDays As Integer = d(p + n - 3) Or (CInt(d(p + n - 2)) << 8) Or (CInt(d(p + n - 1)) << 16)
                For k As Integer = iScale To 6
                    lTicks *= 10
                Next
                p += n
                Return DateText(New DateTime(1, 1, 1).AddDays(iDays).AddTicks(lTicks))
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD, &H63, &H23, &H22
                Dim bLong As Boolean = t = &H63 OrElse t = &H23 OrElse t = &H22
                Dim bPlp As Boolean = Not bLong AndAlso BitConverter.ToUInt16(d, p) = &HFFFF
                p += If(bLong, 4, 2)
                If t <> &HA5 AndAlso t <> &HAD AndAlso t <> &H22 Then p += 5
                Dim bytes As Byte()
                If bPlp Then
                    If BitConverter.ToUInt64(d, p) = ULong.MaxValue Then p += 8 : Return DBNull.Value
                    p += 8
                    Dim ms As New MemoryStream
                    Do
                        Dim iChunk As Integer = BitConverter.ToInt32(d, p)
                        p += 4
                        If iChunk = 0 Then Exit Do
                        ms.Write(d, p, iChunk)
                        p += iChunk
                    Loop
                    bytes = ms.ToArray()
                Else
                    Dim n As Integer = If(bLong, BitConverter.ToInt32(d, p), CInt(BitConverter.ToUInt16(d, p)))
                    p += If(bLong, 4, 2)
                    If n = -1 OrElse (Not bLong AndAlso n = &HFFFF) Then Return DBNull.Value
                    bytes = d.Skip(p).Take(n).ToArray()
                    p += n
                End If
                If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(bytes)
                If t = &HA5 OrElse t = &HAD OrElse t = &H22 Then Return bytes
                Return Encoding.GetEncoding(1252).GetString(bytes)
        End Select
        Throw New NotSupportedException("Parameter type 0x" & Hex(t) & " is not supported by the SQL Server stand-in.")
    End Function

    Private Shared Function DateText(dt As DateTime) As String
        Return dt.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DecimalText(dec As Decimal) As String
        Return dec.ToString(CultureInfo.InvariantCulture)
    End Function

    ' Transaction manager request: 5 begin, 7 commit, 8 rollback.
    Private Sub TransactionRequest(msg As Byte())
        Dim iRequest As Integer = BitConverter.ToUInt16(msg, HeadersLength(msg))
        Try
            Select Case iRequest
                Case 5
                    _engine.Begin()
                    _lTransaction = Interlocked.Increment(_lastTransaction)
                    EnvChange(8, ByteValue(BitConverter.GetBytes(_lTransaction)), ByteValue(New Byte() {}))
                Case 7, 8
                    If iRequest = 7 Then _engine.Commit() Else _engine.Rollback()
                    EnvChange(CByte(iRequest + 2), ByteValue(New Byte() {}), ByteValue(BitConverter.GetBytes(_lTransaction)))
            End Select
            Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            ErrorToken(SqlEngine.ErrorNumber(ex), 16, SqlEngine.CleanMessage(ex))
            Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    ' Runs a batch and writes its results; in an RPC the statements end with DONEINPROC, then DONEPROC.
    Private Sub Respond(sSql As String, params As Dictionary(Of String, Object), bRpc As Boolean)
        Dim results As New List(Of StatementResult)
        Dim exError As Exception = Nothing
        Try
            _engine.Execute(sSql, params, results)
        Catch ex As Exception
            exError = ex
            Console.Error.WriteLine("error: {0} | {1}", SqlEngine.CleanMessage(ex), sSql)
        End Try
        For i As Integer = 0 To results.Count - 1
            Dim r As StatementResult = results(i)
            If r.Columns IsNot Nothing Then WriteRows(r)
            Dim bLast As Boolean = Not bRpc AndAlso exError Is Nothing AndAlso i = results.Count - 1
            Done(If(bRpc, &HFF, &HFD), If(bLast, 0, 1) Or If(r.CurCmd <> 0, &H10, 0), r.CurCmd, r.RowCount)
        Next
        If exError IsNot Nothing Then ErrorToken(SqlEngine.ErrorNumber(exError), 16, SqlEngine.CleanMessage(exError))
        If bRpc Then
            _w.Write(CByte(&H79))
            _w.Write(If(exError Is Nothing, 0, 1))
            Done(&HFE, If(exError Is Nothing, 0, 2), &HE0, 0)
        ElseIf exError IsNot Nothing OrElse results.Count = 0 Then
            Done(&HFD, If(exError Is Nothing, 0, 2), 0, 0)
        End If
    End Sub

    Private Sub WriteRows(r As StatementResult)
        _w.Write(CByte(&H81))
        _w.Write(CUShort(r.Columns.Count))
        For Each c As ColumnInfo In r.Columns
            _w.Write(0)
            _w.Write(CUShort(1))
            Select Case c.Kind
                Case "int" : _w.Write(New Byte() {&H26, CByte(c.Size)})
                Case "bit" : _w.Write(New Byte() {&H68, 1})
                Case "dec" : _w.Write(New Byte() {&H6A, CByte(DecimalLength(c.Precision)), CByte(c.Precision), CByte(c.Scale)})
                Case "flt" : _w.Write(New Byte() {&H6D, 8})
                Case "dtm" : _w.Write(New Byte() {&H6F, 8})
                Case "bin"
                    _w.Write(CByte(&HA5))
                    _w.Write(UShort.MaxValue)
                ' Every column kind not listed above is described as nvarchar with the fixed
                ' collation. Results therefore never carry SQL Server types such as date, time,
                ' money or xml.
                Case Else
                    _w.Write(CByte(&HE7))
                    _w.Write(If(c.Size = -1, UShort.MaxValue, CUShort(c.Size * 2)))
                    _w.Write(Collation)
            End Select
            Dim sName As String = If(c.Name.Length > 128, c.Name.Substring(0, 128), c.Name)
            _w.Write(CByte(sName.Length))
            _w.Write(sName.ToCharArray())
        Next
        For Each row As Object() In r.Rows
            _w.Write(CByte(&HD1))
            For i As Integer = 0 To r.Columns.Count - 1
                WriteValue(r.Columns(i), row(i))
            Next
        Next
    End Sub

    Private Sub WriteValue(c As ColumnInfo, v As Object)
        Dim bNull As Boolean = IsDBNull(v)
        Select Case c.Kind
            Case "int"
                _w.Write(CByte(If(bNull, 0, c.Size)))
                If bNull Then Return
                Select Case c.Size
                    Case 1 : _w.Write(CByte(CLng(v) And 255))
                    Case 2 : _w.Write(CShort(CLng(v)))
                    Case 4 : _w.Write(CInt(CLng(v)))
                    Case Else : _w.Write(CLng(v))
                End Select
            Case "bit"
                _w.Write(CByte(If(bNull, 0, 1)))
                If Not bNull Then _w.Write(CByte(If(CBool(v), 1, 0)))
            Case "flt"
                _w.Write(CByte(If(bNull, 0, 8)))
                If Not bNull Then _w.Write(CDbl(v))
            Case "dtm"
                _w.Write(CByte(If(bNull, 0, 8)))
                If bNull Then Return
                Dim dt As DateTime = CDate(v)
                Dim iDays As Integer = (dt.Date - New DateTime(1900, 1, 1)).Days
                Dim lTicks As Long = CLng(Math.Round(dt.TimeOfDay.Ticks * 0.00003))
                If lTicks >= 25920000 Then iDays += 1 : lTicks = 0
                _w.Write(iDays)
                _w.Write(CUInt(lTicks))
            Case "dec"
                Dim n As Integer = DecimalLength(c.Precision)
                _w.Write(CByte(If(bNull, 0, n)))
                If bNull Then Return
                Dim dec As Decimal = Decimal.Round(CDec(v), c.Scale, MidpointRounding.AwayFromZero)
                Dim mag As Decimal = Math.Abs(dec)
                For k As Integer = 1 To c.Scale
                    mag *= 10D
                Next
                Dim bits As Integer() = Decimal.GetBits(Decimal.Truncate(mag))
                Dim bytes(15) As Byte
                For k As Integer = 0 To 2
                    Array.Copy(BitConverter.GetBytes(bits(k)), 0, bytes, k * 4, 4)
                Next
                _w.Write(CByte(If(dec < 0, 0, 1)))
                _w.Write(bytes, 0, n - 1)
            Case Else
                Dim data As Byte() = If(bNull, Nothing, If(c.Kind = "bin", CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v))))
                If c.Size <> -1 Then
                    _w.Write(If(bNull, UShort.MaxValue, CUShort(data.Length)))
                    If Not bNull Then _w.Write(data)
                ElseIf bNull Then
                    _w.Write(ULong.MaxValue)
                Else
                    _w.Write(CULng(data.Length))
                    If data.Length > 0 Then
                        _w.Write(data.Length)
                        _w.Write(data)
                    End If
                    _w.Write(0)
                End If
        End Select
    End Sub

    Private Shared Function DecimalLength(iPrecision As Integer) As Integer
        Return If(iPrecision <= 9, 5, If(iPrecision <= 19, 9, If(iPrecision <= 28, 13, 17)))
    End Function

    Private Sub Done(bToken As Integer, iStatus As Integer, iCmd As Integer, lCount As Long)
        _w.Write(CByte(bToken))
        _w.Write(CUShort(iStatus))
        _w.Write(CUShort(iCmd))
        _w.Write(lCount)
    End Sub

    Private Sub ErrorToken(iNumber As Integer, iClass As Integer, sMessage As String)
        Dim body As New MemoryStream
        Dim bw As New BinaryWriter(body, Encoding.Unicode)
        bw.Write(iNumber)
        bw.Write(CByte(1))
        bw.Write(CByte(iClass))
        bw.Write(CUShort(sMessage.Length))
        bw.Write(sMessage.ToCharArray())
        bw.Write(CByte(7))
        bw.Write("STANDIN".ToCharArray())
        bw.Write(CByte(0))
        bw.Write(1)
        Token(&HAA, body.ToArray())
    End Sub

    Private Sub EnvChange(bType As Byte, newValue As Byte(), oldValue As Byte())
        Token(&HE3, New Byte() {bType}.Concat(newValue).Concat(oldValue).ToArray())
    End Sub

    Private Shared Function StringValue(s As String) As Byte()
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Private Shared Function ByteValue(b As Byte()) As Byte()
        Return New Byte() {CByte(b.Length)}.Concat(b).ToArray()
    End Function

    Private Sub Token(bToken As Byte, body As Byte())
        _w.Write(bToken)
        _w.Write(CUShort(body.Length))
        _w.Write(body)
    End Sub

End Class
