Imports ConversionStorage.Domain
''' <summary>
''' Gathers one page image's fields. Unlike DocumentsValidator, the setters throw instead of
''' logging, so a bad value stops the caller.
''' </summary>
Public Class ImagesValidator

    Private iDocID As Integer
    Private sFileName As String
    Private iID As Integer
    Private iPageNumber As Integer
    Private sRelativePath As String

    Public Sub setDocID(ByVal DocID As Integer)
        If DocID > 0 Then
            iDocID = DocID
        Else
            Throw New System.ArgumentOutOfRangeException("Images", "DocID must be greater than zero")
        End If
    End Sub

    Public Sub setFileName(ByVal FileName As String)
        ' Length is read before the empty check, so a Nothing name fails with
        ' NullReferenceException, not the range exception. An empty string gets the "must have a
        ' value" error.
        If FileName.Length > 30 Then Throw New ArgumentOutOfRangeException("FileName", "FileName must be 30 characters or fewer")
        If String.IsNullOrEmpty(FileName) Then Throw New ArgumentOutOfRangeException("FileName", "FileName must have a value")
        sFileName = FileName
    End Sub

    Public Sub setID(ByVal ID As Integer)
        iID = ID
    End Sub

    Public Sub setPageNumber(ByVal PageNumber As Integer)
        If PageNumber > 0 Then
            iPageNumber = PageNumber
        Else
            Throw New ArgumentOutOfRangeException("PageNumber", "PageNumber must be greater than zero")
        End If
    End Sub

    Public Sub setRelativePath(ByVal RelativePath As String)
        ' As with FileName, a Nothing path fails on Length before the empty check.
        If RelativePath.Length > 30 Then Throw New ArgumentOutOfRangeException("RelativePath", "RelativePath must be 30 characters or fewer")
        If String.IsNullOrEmpty(RelativePath) Then Throw New ArgumentOutOfRangeException("RelativePath", "RelativePath must have a value")
        sRelativePath = RelativePath
    End Sub

    Public Function Validate() As Image
        ' ID is not required and stays 0 unless setID was called. If any required field was never
        ' set, the result is Nothing.
        If (iDocID > 0 AndAlso iPageNumber > 0 AndAlso Not String.IsNullOrEmpty(sFileName) AndAlso Not String.IsNullOrEmpty(sRelativePath)) Then
            Return New Image With {
                .ID = iID,
                .DocID = iDocID,
                .FileName = sFileName,
                .PageNumber = iPageNumber,
                .RelativePath = sRelativePath}
        End If
        Return Nothing
    End Function

End Class
