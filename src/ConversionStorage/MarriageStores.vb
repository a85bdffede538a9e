''' <summary>
''' Stores and reads the marriage license records: licenses, their parties and the parties'
''' parents, and the witnesses. Column names are the Domain property names; ID is the key column.
''' </summary>
Partial Public Class DataController

    Private Shared ReadOnly LICENSE_COLUMNS As String() = {"DocID", "LicenseNumber", "ApplicationDate", "MarriageDate", "RecordedDate", "CeremonyType", "CeremonyCity", "CeremonyCounty", "PerformedBy", "Book", "Page"}
    Private Shared ReadOnly PARTY_COLUMNS As String() = {"LicenseID", "Type", "FirstName", "MiddleName", "LastName", "Suffix", "MaidenName", "SSN", "DOB", "Birthplace", "MarriageCount", "DateEnded", "EndReason", "Race", "Street", "City", "State", "County", "College", "Education"}
    Private Shared ReadOnly PARENT_COLUMNS As String() = {"PartyID", "Type", "Name", "Birthplace"}
    Private Shared ReadOnly WITNESS_COLUMNS As String() = {"LicenseID", "Type", "Name", "Street", "City", "State", "Zip", "Title"}

    Private Shared Function MarriageValues(item As Object, columns As String()) As List(Of Object)
        Dim lstValues As New List(Of Object)
        For Each sName As String In columns
            Dim value As Object = item.GetType.GetProperty(sName).GetValue(item)
            If TypeOf value Is String AndAlso String.IsNullOrWhiteSpace(CStr(value)) Then value = Nothing
            lstValues.Add("@" & sName)
            lstValues.Add(value)
        Next
        Return lstValues
    End Function

    ''' <summary>
    ''' Inserts the item (blank text as NULL) and returns the new key.
    ''' </summary>
    Private Shared Function InsertMarriageRow(table As String, key As String, item As Object, columns As String()) As Integer
        Execute(String.Format("INSERT INTO {0} ({1}) VALUES ({2})", table, String.Join(", ", columns.Select(Function(s) "[" & s & "]")), String.Join(", ", columns.Select(Function(s) "@" & s))),
                MarriageValues(item, columns).ToArray)
        Return CInt(Query(String.Format("SELECT MAX([{0}]) FROM {1}", key, table)).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Writes the item's set values over the row with its ID; blank text and Nothing keep the stored value.
    ''' </summary>
    Private Shared Sub UpdateMarriageRow(table As String, key As String, item As Object, columns As String())
        Dim lstValues As List(Of Object) = MarriageValues(item, columns)
        lstValues.AddRange({"@ID", item.GetType.GetProperty("ID").GetValue(item)})
        Execute(String.Format("UPDATE {0} SET {1} WHERE [{2}] = @ID", table, String.Join(", ", columns.Select(Function(s) String.Format("[{0}] = ISNULL(@{0}, [{0}])", s))), key), lstValues.ToArray)
    End Sub

    ''' <summary>
    ''' MarriageLicenses table.
    ''' </summary>
    Public Class MarriageLicenses
        ''' <summary>
        ''' Inserts one license and returns its LicenseID.
        ''' </summary>
        Public Shared Function StoreMarriageLicense(license As Domain.MarriageLicense) As Integer
            Return InsertMarriageRow("MarriageLicenses", "LicenseID", license, LICENSE_COLUMNS)
        End Function

        ''' <summary>
        ''' The license of this document, Nothing when there is none.
        ''' </summary>
        Public Shared Function GetMarriageLicense(docID As Integer) As Domain.MarriageLicense
            Return ReadRow(Of Domain.MarriageLicense)("MarriageLicenses", "LicenseID", "DocID = @DocID", "@DocID", docID)
        End Function

        ''' <summary>
        ''' Writes the license's set values over the row with its ID.
        ''' </summary>
        Public Shared Sub UpdateMarriageLicense(license As Domain.MarriageLicense)
            UpdateMarriageRow("MarriageLicenses", "LicenseID", license, LICENSE_COLUMNS)
        End Sub
    End Class

    ''' <summary>
    ''' MarriageParties table.
    ''' </summary>
    Public Class MarriageParties
        ''' <summary>
        ''' Inserts one party and returns its PartyID.
        ''' </summary>
        Public Shared Function StoreMarriageParty(party As Domain.MarriageParty) As Integer
            Return InsertMarriageRow("MarriageParties", "PartyID", party, PARTY_COLUMNS)
        End Function

        ''' <summary>
        ''' The first party of this license and type, Nothing when there is none.
        ''' </summary>
        Public Shared Function GetMarriageParty(licenseId As Integer?, type As Integer) As Domain.MarriageParty
            Return ReadRow(Of Domain.MarriageParty)("MarriageParties", "PartyID", "ISNULL(LicenseID, 0) = @LicenseID AND [Type] = @Type", "@LicenseID", If(licenseId, 0), "@Type", type)
        End Function

        ''' <summary>
        ''' Writes the party's set values over the row with its ID.
        ''' </summary>
        Public Shared Sub UpdateMarriageParty(party As Domain.MarriageParty)
            UpdateMarriageRow("MarriageParties", "PartyID", party, PARTY_COLUMNS)
        End Sub
    End Class

    ''' <summary>
    ''' MarriagePartyParents table.
    ''' </summary>
    Public Class MarriagePartyParents
        ''' <summary>
        ''' Inserts one parent and returns its ParentID.
        ''' </summary>
        Public Shared Function StoreMarriagePartyParent(parent As Domain.MarriagePartyParent) As Integer
            Return InsertMarriageRow("MarriagePartyParents", "ParentID", parent, PARENT_COLUMNS)
        End Function

        ''' <summary>
        ''' The party's parent of this type ("Mother" or "Father"), Nothing when there is none.
        ''' </summary>
        Public Shared Function GetMarriagePartyParent(partyId As Integer, type As String) As Domain.MarriagePartyParent
            Return ReadRow(Of Domain.MarriagePartyParent)("MarriagePartyParents", "ParentID", "PartyID = @PartyID AND [Type] = @Type", "@PartyID", partyId, "@Type", type)
        End Function

        ''' <summary>
        ''' Writes the parent's set values over the row with its ID.
        ''' </summary>
        Public Shared Sub UpdateMarriagePartyParent(parent As Domain.MarriagePartyParent)
            UpdateMarriageRow("MarriagePartyParents", "ParentID", parent, PARENT_COLUMNS)
        End Sub
    End Class

    ''' <summary>
    ''' MarriageWitnesses table: witnesses and officiants.
    ''' </summary>
    Public Class MarriageWitness
        ''' <summary>
        ''' The witness of this license with this name and type, Nothing when there is none.
        ''' </summary>
        Public Shared Function GetMarriageWitness(licenseId As Integer?, name As String, type As Integer) As Domain.MarriageWitness
            Return ReadRow(Of Domain.MarriageWitness)("MarriageWitnesses", "WitnessID", "ISNULL(LicenseID, 0) = @LicenseID AND Name = @Name AND [Type] = @Type",
                                                           "@LicenseID", If(licenseId, 0), "@Name", If(name, String.Empty), "@Type", type)
        End Function

        ''' <summary>
        ''' Writes the witness's set values over the row with its ID; a witness without an ID
        ''' (none was stored to update) is inserted.
        ''' </summary>
        Public Shared Sub UpdateMarriageWitness(witness As Domain.MarriageWitness)
            If witness.ID = 0 Then
                InsertMarriageRow("MarriageWitnesses", "WitnessID", witness, WITNESS_COLUMNS)
            Else
                UpdateMarriageRow("MarriageWitnesses", "WitnessID", witness, WITNESS_COLUMNS)
            End If
        End Sub

        ''' <summary>
        ''' Inserts every witness of the list.
        ''' </summary>
        Public Shared Sub StoreMarriageWitnesses(witnesses As List(Of Domain.MarriageWitness))
            For Each witness As Domain.MarriageWitness In witnesses
                InsertMarriageRow("MarriageWitnesses", "WitnessID", witness, WITNESS_COLUMNS)
            Next
        End Sub
    End Class

End Class
