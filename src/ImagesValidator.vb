Imports ConversionStorage

''' <summary>
''' Turns one source image row into a Domain.Image.
''' </summary>
Public Class ImagesValidator

    Private mImage As New Domain.Image

    ''' <summary>Sets the document the image belongs to.</summary>
    Public Sub setDocID(ByVal docID As Integer)
        mImage.DocID = docID
    End Sub

    ''' <summary>Sets the image's file name.</summary>
    Public Sub setFileName(ByVal fileName As String)
        mImage.FileName = fileName
    End Sub

    ''' <summary>Sets the image's page number.</summary>
    Public Sub setPageNumber(ByVal pageNumber As Integer)
        mImage.PageNumber = pageNumber
    End Sub

    ''' <summary>Sets the folder, relative to the image store, that holds the file.</summary>
    Public Sub setRelativePath(ByVal relativePath As String)
        mImage.RelativePath = relativePath
    End Sub

    ''' <summary>
    ''' Returns the image, or Nothing when it has no file name.
    ''' </summary>
    Public Function Validate() As Domain.Image
        If String.IsNullOrWhiteSpace(mImage.FileName) Then Return Nothing
        Return mImage
    End Function

End Class
