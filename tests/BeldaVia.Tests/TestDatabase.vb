Imports System.Net.Sockets
Imports ConversionStorage

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh destination database, made from src/Database/Destination.sql on the SQL Server
''' stand-in (started here when nothing listens on its port), with DataController pointed at it.
''' </summary>
Public Class TestDatabase
    Implements IDisposable

    Public Const Server As String = "127.0.0.1"
    Public Shared ReadOnly Root As String = FindRoot()
    Private Shared standIn As Process

    Public ReadOnly Name As String = "t" & Guid.NewGuid.ToString("N").Substring(0, 12)
    Public ReadOnly Connection As SqlConnection

    Public Sub New()
        If Environment.GetEnvironmentVariable("NTLM_USER_FILE") Is Nothing Then
            Environment.SetEnvironmentVariable("NTLM_USER_FILE", Path.Combine(Root, "stubs", "SqlServer", "ntlm-user"))
        End If
        EnsureServer()
        Dim create As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --create {1} --script ""{2}""", StandInExe, Name, Path.Combine(Root, "src", "Database", "Destination.sql"))) With {.UseShellExecute = False})
        create.WaitForExit()
        Assert.Equal(0, create.ExitCode)
        DataController.CreateConnectionString(Server, Name)
        Connection = New SqlConnection(DataController.ConnectionString)
        Connection.Open()
    End Sub

    ''' <summary>
    ''' The program's main form as the conversion routines see it (its default instance).
    ''' </summary>
    Public Shared ReadOnly Property Form As BeldaVia.frmMain
        Get
            Return BeldaVia.My.MyProject.Forms.frmMain
        End Get
    End Property

    Private Shared ReadOnly Property StandInExe As String
        Get
            Return Path.Combine(Root, "stubs", "SqlServer", "bin", "Debug", "net48", "SqlServerStandIn.exe")
        End Get
    End Property

    Private Shared Function FindRoot() As String
        Dim sDir As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(sDir, "src", "Database", "Destination.sql"))
            sDir = Path.GetDirectoryName(sDir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return sDir
    End Function

    Private Shared Function Listening() As Boolean
        Try
            Using client As New TcpClient(Server, 1433)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Shared Sub EnsureServer()
        If Listening() Then Return
        standIn = Process.Start(New ProcessStartInfo("mono", """" & StandInExe & """") With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() standIn.Kill()
        For i As Integer = 1 To 100
            If Listening() Then Return
            Threading.Thread.Sleep(200)
        Next
    End Sub

    ''' <summary>
    ''' The first value of a query on the test database.
    ''' </summary>
    Public Function Scalar(sql As String) As Object
        Using cmd As New SqlCommand(sql, Connection)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' The rows of a query on the test database.
    ''' </summary>
    Public Function Rows(sql As String) As DataRowCollection
        Return DataController.Query(sql).Rows
    End Function

    ''' <summary>
    ''' A source reader over rows given as text: the first row names the columns, separated by |.
    ''' </summary>
    Public Shared Function Source(header As String, ParamArray lines() As String) As DataTableReader
        Dim dtSource As New DataTable
        For Each sColumn As String In header.Split("|"c)
            dtSource.Columns.Add(sColumn)
        Next
        For Each sLine As String In lines
            dtSource.Rows.Add(sLine.Split("|"c).Select(Function(s) If(s = "NULL", CObj(DBNull.Value), s)).ToArray)
        Next
        Return dtSource.CreateDataReader()
    End Function

    ''' <summary>
    ''' Runs a Private routine of modMain, as its Public caller would.
    ''' </summary>
    Public Shared Function RunPrivate(name As String, ParamArray args() As Object) As Object
        Dim method As Reflection.MethodInfo = GetType(BeldaVia.frmMain).Assembly.GetType("BeldaVia.modMain").GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Try
            Return method.Invoke(Nothing, args)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Serves the folder's text files through the text-driver stand-in (stubs/TextDriver/serve.sh) and
    ''' sets the settings it prints in this process, so the program's text-driver connection reads them.
    ''' </summary>
    Public Shared Sub ServeTextFolder(folder As String)
        Dim serve As Process = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}""", Path.Combine(Root, "stubs", "TextDriver", "serve.sh"), folder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim sOutput As String = serve.StandardOutput.ReadToEnd()
        serve.WaitForExit()
        Assert.Equal(0, serve.ExitCode)
        For Each sLine As String In sOutput.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim aSetting As String() = sLine.Replace("export ", "").Split({"="c}, 2)
            Environment.SetEnvironmentVariable(aSetting(0), aSetting(1))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub
End Class
