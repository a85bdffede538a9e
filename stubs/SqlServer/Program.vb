' Stand-in for SQL Server for BeldaVia (no SQL Server can be had here): speaks enough TDS on
' 127.0.0.1 for Mono's System.Data.SqlClient and hands every statement to SQLite.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Command line: [--port N] [--data DIR] serves; [--data DIR] --create NAME --script FILE makes
''' database NAME from a T-SQL script and exits.
''' </summary>
Public Module Program

    ''' <summary>Parses the command line, then creates a database or serves clients.</summary>
    Public Function Main(args As String()) As Integer
        Dim iPort As Integer = 1433
        Dim sData As String = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_DATA")
        If String.IsNullOrEmpty(sData) Then sData = "/tmp/sqlserver-standin"
        Dim sCreate As String = Nothing
        Dim sScript As String = Nothing
        For i As Integer = 0 To args.Length - 1 Step 2
            Dim sValue As String = If(i + 1 < args.Length, args(i + 1), Nothing)
            If sValue Is Nothing Then Return Usage()
            Select Case args(i)
                Case "--port" : iPort = CInt(sValue)
                Case "--data" : sData = sValue
                Case "--create" : sCreate = sValue
                Case "--script" : sScript = sValue
                Case Else : Return Usage()
            End Select
        Next
        Directory.CreateDirectory(sData)

        If sCreate IsNot Nothing OrElse sScript IsNot Nothing Then
            If sCreate Is Nothing OrElse sScript Is Nothing Then Return Usage()
            Try
                SqlEngine.CreateDatabase(DatabasePath(sData, sCreate), File.ReadAllText(sScript))
                Console.WriteLine("Created database {0} in {1}", sCreate, DatabasePath(sData, sCreate))
                Return 0
            Catch ex As Exception
                Console.Error.WriteLine("Could not create database {0}: {1}", sCreate, ex.Message)
                Return 1
            End Try
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, iPort)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:{0}, databases in {1}", iPort, sData)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, sData)
            Dim thread As New Thread(AddressOf session.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Function

    ''' <summary>The SQLite file of a database name (names compare without regard to case).</summary>
    Public Function DatabasePath(sData As String, sName As String) As String
        Return Path.Combine(sData, sName.ToLowerInvariant() & ".db")
    End Function

    Private Function Usage() As Integer
        Console.Error.WriteLine("usage: SqlServerStandIn.exe [--port N] [--data DIR]" & Environment.NewLine &
                                "       SqlServerStandIn.exe [--data DIR] --create NAME --script FILE")
        Return 2
    End Function

End Module
