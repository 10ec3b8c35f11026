Imports ConversionStorage

''' <summary>
''' Turns a source subdivision into a Domain.Subdivision.
''' </summary>
Public Class SubdivisionsValidator

    Private mName As String
    Private mCode As String
    Private mCityID As Integer

    ''' <summary>
    ''' Sets the subdivision name.
    ''' </summary>
    Public Sub setSubdivisionName(ByVal name As String)
        mName = name
    End Sub

    ''' <summary>
    ''' Sets the subdivision code.
    ''' </summary>
    Public Sub setSubdivisionCode(ByVal code As String)
        mCode = code
    End Sub

    ''' <summary>
    ''' Sets the city the subdivision belongs to.
    ''' </summary>
    Public Sub setCityID(ByVal cityID As Integer)
        mCityID = cityID
    End Sub

    ''' <summary>
    ''' Returns the subdivision.
    ''' </summary>
    Public Function Validate() As Domain.Subdivision
        Return New Domain.Subdivision With {.SubdivisionName = mName, .SubdivisionCode = mCode, .CityID = mCityID}
    End Function

End Class
