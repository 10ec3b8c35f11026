Imports ConversionStorage

''' <summary>
''' Turns a source instrument code and name into a Domain.Instrument that fits the Instruments
''' table (InstrumentCode 20, InstrumentName 100 characters).
''' </summary>
Public Class InstrumentsValidator

    Private mCode As String
    Private mName As String

    ''' <summary>
    ''' Cleans the name and cuts it to 100 characters, logging each change.
    ''' </summary>
    Public Sub setInstrumentName(ByVal name As String, ByVal logs As List(Of Domain.ConversionLog))
        mName = checkString(name, "InstrumentName", 100, logs)
    End Sub

    ''' <summary>
    ''' Cleans the code and cuts it to 20 characters, logging each change; an empty code takes the
    ''' name instead.
    ''' </summary>
    Public Sub setCode(ByVal code As String, ByVal name As String, ByVal logs As List(Of Domain.ConversionLog))
        If String.IsNullOrEmpty(code) Then code = name
        mCode = checkString(code, "InstrumentCode", 20, logs)
    End Sub

    ''' <summary>
    ''' Returns the instrument.
    ''' </summary>
    Public Function Validate() As Domain.Instrument
        Return New Domain.Instrument With {.InstrumentCode = mCode, .InstrumentName = mName}
    End Function

    ''' <summary>
    ''' Cleans the value and cuts it to the limit; entries are tagged with the Instruments section.
    ''' </summary>
    Private Function checkString(ByVal value As String, ByVal fieldName As String, ByVal limit As Integer, ByVal logs As List(Of Domain.ConversionLog)) As String
        Dim log As New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Instruments.ToString()}
        Return GlobalMethods.CheckStringForLengthError(value, fieldName, limit, logs, log)
    End Function

End Class
