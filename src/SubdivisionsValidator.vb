Imports ConversionStorage.Domain

''' <summary>
''' Collects one subdivision's name and code, then builds the record in Validate.
''' </summary>
Public Class SubdivisionsValidator
    Private sName As String = String.Empty
    Private sCode As String = String.Empty

    ''' <summary>
    ''' The name, at most 100 characters. A blank name is logged as Invalid_Entry when required.
    ''' </summary>
    Public Sub setSubdivisionName(ByVal Name As String, ByVal required As Boolean, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If String.IsNullOrWhiteSpace(Name) Then
            If required Then logErrorMessages("SubdivisionName", "Invalid Entry", "Blank Name", "Subdivision name is blank, the subdivision will not be stored", Name, "", logs, logTemplate)
        Else
            sName = CheckStringForLengthError(Name, "SubdivisionName", 100, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The code, at most 20 characters. A blank code is logged as Invalid_Entry when required.
    ''' </summary>
    Public Sub setSubdivisionCode(ByVal Code As String, ByVal required As Boolean, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If String.IsNullOrWhiteSpace(Code) Then
            If required Then logErrorMessages("SubdivisionCode", "Invalid Entry", "Blank Code", "Subdivision code is blank", Code, "", logs, logTemplate)
        Else
            sCode = CheckStringForLengthError(Code, "SubdivisionCode", 20, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The subdivision, or Nothing when it has no name.
    ''' </summary>
    Public Function Validate() As Subdivision
        If String.IsNullOrEmpty(sName) Then Return Nothing
        Return New Subdivision With {.Name = sName, .Code = sCode}
    End Function
End Class
