Imports System.Collections.Generic
Imports ConversionStorage.Domain

''' <summary>
''' Accumulates one customer through the setters, then builds the record in Validate. Each text
''' setter throws ArgumentOutOfRangeException over its limit, and a Nothing argument fails on
''' .Length.
''' </summary>
Public Class CustomersValidator
    Private sName As String = String.Empty
    Private sAddress1 As String = String.Empty
    Private sAddress2 As String = String.Empty
    Private sCity As String = String.Empty
    Private sState As String = String.Empty
    Private sZip As String = String.Empty
    Private sPhone As String = String.Empty
    Private sFax As String = String.Empty
    Private sEmail As String = String.Empty
    Private bCredit As Boolean = False
    Private bDebit As Boolean = False
    Private iLimit As Integer = 0
    Private bActive As Boolean = True
    Private iAccountType As Integer = 0
    Private bPrintReturnLabels As Boolean = True
    Private sExternalID As String = String.Empty
    Private sContact As String = String.Empty
    Private sNotes As String = String.Empty
    Private sSelectionName As String = String.Empty
    Private bEmailReceipts As Boolean = False

    Public Enum Field
        Name
        Address1
        Address2
        City
        State
        Zip
        Phone
        Fax
        EMail
        Credit
        Debit
        Limit
        Active
        AccountType
        PrintReturnLabels
        ExternalID
        Contact
        Notes
    End Enum

    ''' <summary>
    ''' Fill this before calling setState, since lookups only see entries already present.
    ''' </summary>
    Public StateMap As New List(Of Tuple(Of String, String))

    Public Sub setName(ByVal Name As String)
        If Name.Length <= 50 Then
            sName = Name
            ' The selection name always follows the latest customer name.
            sSelectionName = Name
        Else
            Throw New ArgumentOutOfRangeException("Name", "Name must be 50 characters or fewer")
        End If
    End Sub

    Public Sub setAddress1(ByVal Address1 As String)
        If Address1.Length <= 50 Then
            sAddress1 = Address1
        Else
            Throw New ArgumentOutOfRangeException("Address1", "Address 1 must be 50 characters or fewer")
        End If
    End Sub

    Public Sub setAddress2(ByVal Address2 As String)
        If Address2.Length <= 50 Then
            sAddress2 = Address2
        Else
            Throw New ArgumentOutOfRangeException("Address2", "Address 2 must be 50 characters or fewer")
        End If
    End Sub

    Public Sub setCity(ByVal City As String)
        If City.Length <= 50 Then
            ' The limit is checked before trimming, so a 51-character city ending in a comma still
            ' throws.
            sCity = City.Trim(","c, " "c)
        Else
            Throw New ArgumentOutOfRangeException("City", "City must be 50 characters or fewer")
        End If
    End Sub

    Public Sub setState(ByVal State As String)
        ' Item1 is matched ignoring case and replaced by Item2 only when Item2 is not blank. An
        ' unmatched input is kept as given, so an unmapped name longer than two characters throws.
        Dim match = StateMap.FirstOrDefault(Function(x) x.Item1.Equals(State, StringComparison.OrdinalIgnoreCase))
        If match IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(match.Item2) Then
            State = match.Item2
        End If
        ' Empty and one-character values also pass.
        If State.Length <= 2 Then
            sState = State
        Else
            Throw New ArgumentOutOfRangeException("State", "State must be 2 characters")
        End If
    End Sub

    Public Sub setZip(ByVal Zip As String)
        If Zip.Length <= 10 Then
            sZip = Zip
        Else
            Throw New ArgumentOutOfRangeException("Zip", "Zip must be 10 characters or fewer")
        End If
    End Sub

    Public Sub setPhone(ByVal Phone As String)
        If Phone.Length <= 50 Then
            sPhone = Phone
        Else
            Throw New ArgumentOutOfRangeException("Phone", "Phone must be 50 characters or fewer")
        End If
    End Sub

    Public Sub setFax(ByVal Fax As String)
        If Fax.Length <= 50 Then
            sFax = Fax
        Else
            Throw New ArgumentOutOfRangeException("Fax", "Fax must me 50 characters or fewer")
        End If

    End Sub

    Public Sub setEMail(ByVal EMail As String)
        If EMail.Length <= 100 Then
            sEmail = EMail
        Else
            Throw New ArgumentOutOfRangeException("EmailAddress", "EmailAddress must be 100 characters or fewer")
        End If
    End Sub

    Public Sub setCredit(ByVal Credit As Boolean)
        ' The flag only latches on, so passing False never clears an earlier True.
        If Credit Then
            bCredit = True
        End If
    End Sub

    Public Sub setDebit(ByVal Debit As Boolean)
        If Debit Then
            bDebit = True
        End If
    End Sub

    Public Sub setExternalID(ByVal ExternalID As String)
        If ExternalID.Length <= 20 Then
            sExternalID = ExternalID
        Else
            Throw New ArgumentOutOfRangeException("ExternalID", "External ID must be 20 characters or fewer")
        End If
    End Sub

    Public Sub setContact(ByVal Contact As String)
        If Contact.Length <= 50 Then
            sContact = Contact
        Else
            Throw New ArgumentOutOfRangeException("Contact", "Contact must be 50 characters or fewer")
        End If
    End Sub

    ''' <summary>
    ''' Notes accumulate across calls with no length limit. For example, "a" then "b" gives "a",
    ''' newline, "b". An empty first note adds no separator.
    ''' </summary>
    Public Sub setNotes(ByVal Notes As String)
        If Not String.IsNullOrEmpty(sNotes) Then
            sNotes += Environment.NewLine
            sNotes += Notes
        Else
            sNotes += Notes
        End If
    End Sub

    Public Function Validate() As Customer
        ' Name is the only required field. Callers must handle Nothing when it was never set or
        ' set empty.
        If Not String.IsNullOrEmpty(sName) Then
            Return New Customer With {
                .CustName = sName,
                .CustAddress1 = sAddress1,
                .CustAddress2 = sAddress2,
                .CustCity = sCity,
                .CustState = sState,
                .CustZip = sZip,
                .CustPhone = sPhone,
                .CustFax = sFax,
                .CustEmail = sEmail,
                .CustCredit = bCredit,
                .CustDebit = bDebit,
                .CustPrintReturnLabels = bPrintReturnLabels,
                .ExternalID = sExternalID,
                .Contact = sContact,
                .Notes = sNotes,
                .EmailReceipts = bEmailReceipts,
                .SelectionName = sSelectionName
            }
        Else
            Return Nothing
        End If
    End Function

End Class
