''' <summary>
''' Progress of one conversion pass, shown on frmMain's status label.
''' </summary>
Public Class Status
    Private iTotal As Integer = 0
    Private iCount As Integer = 0

    ''' <summary>
    ''' A pass over total rows; 0 shows messages without a count.
    ''' </summary>
    Public Sub New(total As Integer)
        iTotal = total
    End Sub

    ''' <summary>
    ''' Counts one more row.
    ''' </summary>
    Public Sub incrementCount()
        iCount += 1
    End Sub

    ''' <summary>
    ''' Shows the message with "n of total" (the message alone when total is 0), writes it to the
    ''' log box when bLog is True, and lets the window repaint and see a tick on Cancel.
    ''' </summary>
    Public Sub UpdateStatus(message As String, Optional bLog As Boolean = False)
        Dim sText As String = message
        If iTotal > 0 Then sText = String.Format("{0} ({1} of {2})", message, iCount, iTotal)
        frmMain.lblStatus.Text = sText
        If bLog Then frmMain.WriteLogEntry(sText)
        Application.DoEvents()
    End Sub
End Class
