Imports ConversionStorage

''' <summary>
''' Turns one source legal description into a Domain.Legal. String setters that take logs clean
''' the value and cut it to its Legals column's length, logging each change.
''' </summary>
Public Class LegalsValidator

    Private mLegal As New Domain.Legal

    ''' <summary>Sets the document the legal belongs to.</summary>
    Public Sub setDocID(ByVal docID As Integer)
        mLegal.DocID = docID
    End Sub

    ''' <summary>Sets the city.</summary>
    Public Sub setCityID(ByVal cityID As Integer)
        mLegal.CityID = cityID
    End Sub

    ''' <summary>Sets the subdivision.</summary>
    Public Sub setSubdivisionID(ByVal subdivisionID As Integer)
        mLegal.SubdivisionID = subdivisionID
    End Sub

    ''' <summary>Sets Block (20).</summary>
    Public Sub setBlock(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Block = GlobalMethods.CheckStringForLengthError(value, "Block", 20, logs, log)
    End Sub

    ''' <summary>Sets Lot (20).</summary>
    Public Sub setLot(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Lot = GlobalMethods.CheckStringForLengthError(value, "Lot", 20, logs, log)
    End Sub

    ''' <summary>Sets Township (10).</summary>
    Public Sub setTwp(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Township = GlobalMethods.CheckStringForLengthError(value, "Township", 10, logs, log)
    End Sub

    ''' <summary>Sets Range (10).</summary>
    Public Sub setRange(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Range = GlobalMethods.CheckStringForLengthError(value, "Range", 10, logs, log)
    End Sub

    ''' <summary>Sets Section (10).</summary>
    Public Sub setSection(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Section = GlobalMethods.CheckStringForLengthError(value, "Section", 10, logs, log)
    End Sub

    ''' <summary>Sets the abstract number.</summary>
    Public Sub setAbstractNumber(ByVal abstractNumber As Integer?)
        mLegal.AbstractNumber = abstractNumber
    End Sub

    ''' <summary>Sets SurveyName (100).</summary>
    Public Sub setSurveyName(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.SurveyName = GlobalMethods.CheckStringForLengthError(value, "SurveyName", 100, logs, log)
    End Sub

    ''' <summary>Sets Custom1 (100).</summary>
    Public Sub setCustom1(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Custom1 = GlobalMethods.CheckStringForLengthError(value, "Custom1", 100, logs, log)
    End Sub

    ''' <summary>Sets Custom2 (100).</summary>
    Public Sub setCustom2(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Custom2 = GlobalMethods.CheckStringForLengthError(value, "Custom2", 100, logs, log)
    End Sub

    ''' <summary>Sets Custom3 (100).</summary>
    Public Sub setCustom3(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mLegal.Custom3 = GlobalMethods.CheckStringForLengthError(value, "Custom3", 100, logs, log)
    End Sub

    ''' <summary>Sets the notes.</summary>
    Public Sub setNotes(ByVal notes As String)
        mLegal.Notes = notes
    End Sub

    ''' <summary>Sets the page.</summary>
    Public Sub setPage(ByVal page As Integer?)
        mLegal.Page = page
    End Sub

    ''' <summary>Sets the legal's place among the document's legals; Nothing gives 0.</summary>
    Public Sub setLegalSort(ByVal legalSort As Integer?)
        mLegal.LegalSort = If(legalSort, 0)
    End Sub

    ''' <summary>
    ''' Returns the legal.
    ''' </summary>
    Public Function Validate() As Domain.Legal
        Return mLegal
    End Function


End Class
