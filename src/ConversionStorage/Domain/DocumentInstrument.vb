Namespace Domain
    ''' <summary>
    ''' One row of the DocInstruments table: the instrument of a document with its book and page.
    ''' </summary>
    Public Class DocumentInstrument
        Public Property ID As Integer
        Public Property DocumentId As Integer
        Public Property InstrumentId As Integer
        Public Property Book As String
        Public Property Page As String
        Public Property VolCert As String
    End Class
End Namespace
