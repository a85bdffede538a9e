Imports ConversionStorage.Domain

''' <summary>
''' Builds ConversionLog entries from a template and stores single entries at once.
''' </summary>
Public Class ConversionLogWriter
    Private eSection As GlobalMethods.ConversionSections

    ''' <summary>
    ''' A writer for one conversion area.
    ''' </summary>
    Public Sub New(section As GlobalMethods.ConversionSections)
        eSection = section
    End Sub

    ''' <summary>
    ''' A new entry with the template's DocID, DocNumber and ConversionSection. ex may be Nothing;
    ''' otherwise its message and inner exception are kept.
    ''' </summary>
    Public Shared Function CreateLogEntry(template As ConversionLog, comment As String, ex As Exception, originalValue As String, newValue As String, type As GlobalMethods.EventType) As ConversionLog
        Return New ConversionLog With {
            .DocID = template.DocID,
            .DocNumber = template.DocNumber,
            .ConversionSection = template.ConversionSection,
            .OriginalValue = If(originalValue, String.Empty),
            .NewValue = If(newValue, String.Empty),
            .Exception = If(ex Is Nothing, String.Empty, ex.Message),
            .InnerException = If(ex Is Nothing OrElse ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString),
            .Comment = If(comment, String.Empty),
            .Type = type.ToString}
    End Function

    ''' <summary>
    ''' Stores one entry for an exception at once.
    ''' </summary>
    Public Shared Sub LogException(docID As Integer, docNumber As String, section As GlobalMethods.ConversionSections, comment As String, ex As Exception, type As GlobalMethods.EventType)
        GlobalMethods.WriteConversionLog(docID, docNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), comment, section.ToString, type.ToString)
    End Sub

    ''' <summary>
    ''' Stores one entry at once.
    ''' </summary>
    Public Shared Sub LogError(docID As Integer, docNumber As String, section As GlobalMethods.ConversionSections, comment As String, exception As String, innerException As String, originalValue As String, newValue As String, type As GlobalMethods.EventType)
        GlobalMethods.WriteConversionLog(docID, docNumber, originalValue, newValue, exception, innerException, comment, section.ToString, type.ToString)
    End Sub
End Class
