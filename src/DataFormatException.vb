''' <summary>
''' A source value whose format stops a record from being converted.
''' </summary>
Public Class DataFormatException
    Inherits Exception

    ''' <summary>
    ''' An exception with this message.
    ''' </summary>
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
