Imports ConversionStorage

''' <summary>
''' Builds ConversionLog entries: into a caller's list (CreateLogEntry, logErrorMessages) or
''' straight to storage (LogException).
''' </summary>
Public Class ConversionLogWriter

    Private ReadOnly mSection As GlobalMethods.ConversionSections

    ''' <summary>
    ''' Keeps the section the writer was made for.
    ''' </summary>
    Public Sub New(ByVal section As GlobalMethods.ConversionSections)
        mSection = section
    End Sub

    ''' <summary>
    ''' Returns a new entry that carries the template's DocID, DocNumber and ConversionSection (empty
    ''' when template is Nothing) with the given comment, values and type; type is written with its
    ''' underscores turned into spaces, so Invalid_Date becomes "Invalid Date". Exception holds the
    ''' exception's message and InnerException its inner exception's message, or empty text.
    ''' </summary>
    Public Shared Function CreateLogEntry(ByVal template As Domain.ConversionLog, _
                                          ByVal comment As String, _
                                          ByVal exception As Exception, _
                                          ByVal newValue As String, _
                                          ByVal originalValue As String, _
                                          ByVal type As GlobalMethods.EventType) As Domain.ConversionLog
        Dim log As New Domain.ConversionLog
        If template IsNot Nothing Then
            log.DocID = template.DocID
            log.DocNumber = template.DocNumber
            log.ConversionSection = template.ConversionSection
        End If
        log.DocNumber = If(log.DocNumber, String.Empty)
        log.ConversionSection = If(log.ConversionSection, String.Empty)
        log.Type = type.ToString().Replace("_", " ")
        log.Comment = comment
        log.Exception = If(exception Is Nothing, String.Empty, exception.Message)
        log.InnerException = If(exception Is Nothing OrElse exception.InnerException Is Nothing, String.Empty, exception.InnerException.Message)
        log.OriginalValue = originalValue
        log.NewValue = newValue
        Return log
    End Function

    ''' <summary>
    ''' Adds to logs an entry like CreateLogEntry's, with type as given (for example "Truncation")
    ''' and the comment "title: comment". fieldName is not stored; the comments name the field.
    ''' </summary>
    Public Shared Sub logErrorMessages(ByVal fieldName As String, _
                                       ByVal type As String, _
                                       ByVal title As String, _
                                       ByVal comment As String, _
                                       ByVal originalValue As String, _
                                       ByVal newValue As String, _
                                       ByVal logs As List(Of Domain.ConversionLog), _
                                       ByVal template As Domain.ConversionLog)
        Dim log As Domain.ConversionLog = CreateLogEntry(template, title & ": " & comment, Nothing, newValue, originalValue, GlobalMethods.EventType.Invalid_Entry)
        log.Type = type
        logs.Add(log)
    End Sub

    ''' <summary>
    ''' Writes one entry for the document and section at once through ConversionLogProvider, with
    ''' empty original and new values.
    ''' </summary>
    Public Shared Sub LogException(ByVal docID As Integer, _
                                   ByVal docNumber As String, _
                                   ByVal section As GlobalMethods.ConversionSections, _
                                   ByVal comment As String, _
                                   ByVal exception As Exception, _
                                   ByVal type As GlobalMethods.EventType)
        Dim template As New Domain.ConversionLog With {.DocID = docID, .DocNumber = docNumber, .ConversionSection = section.ToString()}
        Dim log As Domain.ConversionLog = CreateLogEntry(template, comment, exception, String.Empty, String.Empty, type)
        ConversionStorage.DataController.ConversionLogProvider.StoreConversionLog(log)
    End Sub

End Class
