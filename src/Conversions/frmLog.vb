Imports System.Data.SqlClient

Namespace Conversions

    ''' <summary>
    ''' Lists the ConversionLog rows of the destination database in a grid.
    ''' </summary>
    Public Class frmLog

        ''' <summary>
        ''' Destination server, used when no connection is handed in.
        ''' </summary>
        Public Property ServerName As String = String.Empty

        ''' <summary>
        ''' Destination database, used when no connection is handed in.
        ''' </summary>
        Public Property DatabaseName As String = String.Empty

        ''' <summary>
        ''' Connection to read the log through; opened here when it is closed. When Nothing, a
        ''' connection to ServerName/DatabaseName is opened for the load and closed again.
        ''' </summary>
        Public Property con As SqlConnection

        Private Sub frmLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Dim sqlCon As SqlConnection = con
            Dim dtLog As New DataTable

            If sqlCon Is Nothing Then
                sqlCon = New SqlConnection(Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", DatabaseName), "[server]", ServerName))
            End If
            If sqlCon.State = ConnectionState.Closed Then sqlCon.Open()

            Using cmd As New SqlCommand("SELECT ConversionLogID, DocID, DocNumber, ConversionSection, Type, OriginalValue, NewValue, Comment, Exception, InnerException, LogDateTime FROM ConversionLog ORDER BY ConversionLogID", sqlCon)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    dtLog.Load(reader)
                End Using
            End Using
            If con Is Nothing Then sqlCon.Dispose()

            dgvLog.DataSource = dtLog
            Me.Text = String.Format("Conversion log ({0} entries)", dtLog.Rows.Count)
        End Sub

    End Class

End Namespace
