Imports ConversionStorage

''' <summary>
''' Turns one source party row into a Domain.Party.
''' </summary>
Public Class PartiesValidator

    ''' <summary>
    ''' The party's side of the document, stored as Parties.PartyType.
    ''' </summary>
    Public Enum PartyType
        Grantor = 1
        Grantee = 2
    End Enum

    Private mParty As New Domain.Party

    ''' <summary>
    ''' Cleans the name and cuts it to 255 characters, logging each change.
    ''' </summary>
    Public Sub setPartyName(ByVal partyName As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mParty.PartyName = GlobalMethods.CheckStringForLengthError(partyName, "PartyName", 255, logs, log)
    End Sub

    ''' <summary>Sets the party's place among the document's parties of its type.</summary>
    Public Sub setSortOrder(ByVal sortOrder As Integer, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mParty.SortOrder = sortOrder
    End Sub

    ''' <summary>Sets grantor or grantee.</summary>
    Public Sub setPartyType(ByVal type As PartyType)
        mParty.PartyType = CInt(type)
    End Sub

    ''' <summary>Sets the document the party belongs to.</summary>
    Public Sub setDocID(ByVal docID As Integer)
        mParty.DocID = docID
    End Sub

    ''' <summary>
    ''' Returns the party, or Nothing when it has no name.
    ''' </summary>
    Public Function Validate() As Domain.Party
        If String.IsNullOrWhiteSpace(mParty.PartyName) Then Return Nothing
        Return mParty
    End Function

End Class
