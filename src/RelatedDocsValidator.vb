Imports ConversionStorage

''' <summary>
''' Turns one source related-document reference into a Domain.RelatedDocument.
''' </summary>
Public Class RelatedDocsValidator

    Private mRelated As New Domain.RelatedDocument

    ''' <summary>Sets the document that holds the reference.</summary>
    Public Sub setDocID(ByVal docID As Integer)
        mRelated.DocID = docID
    End Sub

    ''' <summary>
    ''' Sets the referenced document number; when checkLength is True it is cleaned and cut to
    ''' 20 characters, logging each change.
    ''' </summary>
    Public Sub setRelatedDocNumber(ByVal value As String, ByVal checkLength As Boolean, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        If checkLength Then
            value = GlobalMethods.CheckStringForLengthError(value, "RelatedDocNumber", 20, logs, log)
        End If
        mRelated.RelatedDocNumber = value
    End Sub

    ''' <summary>Sets the referenced book.</summary>
    Public Sub setRelatedBook(ByVal book As String)
        mRelated.RelatedBook = book
    End Sub

    ''' <summary>Sets the referenced page.</summary>
    Public Sub setRelatedPage(ByVal page As String)
        mRelated.RelatedPage = page
    End Sub

    ''' <summary>
    ''' Returns the reference.
    ''' </summary>
    Public Function Validate() As Domain.RelatedDocument
        Return mRelated
    End Function

End Class
