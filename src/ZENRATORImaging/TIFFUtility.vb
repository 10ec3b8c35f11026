Namespace ZENRATORImaging

    ''' <summary>
    ''' Splits multi-page TIFF images into one file a page.
    ''' </summary>
    Public Class TIFFUtility

        ''' <summary>
        ''' Writes each page of the TIFF fileName into folder as docNumber followed by the page
        ''' number padded to four digits and ".tif", numbering from firstPage: "12345", 3 and a
        ''' three-page file give 123450003.tif, 123450004.tif and 123450005.tif. The file is read and
        ''' the pages written through streams, so GDI+ gets no backslash path.
        ''' </summary>
        Public Sub SplitMultiPageTiff(ByVal fileName As String, ByVal docNumber As String, ByVal firstPage As Integer, ByVal folder As String)
            Using source As Image = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(fileName)))
                For frame As Integer = 0 To source.GetFrameCount(Imaging.FrameDimension.Page) - 1
                    source.SelectActiveFrame(Imaging.FrameDimension.Page, frame)
                    Using page As New Bitmap(source), output As New IO.FileStream(folder & docNumber & (firstPage + frame).ToString().PadLeft(4, "0"c) & ".tif", IO.FileMode.Create)
                        page.Save(output, Imaging.ImageFormat.Tiff)
                    End Using
                Next
            End Using
        End Sub

    End Class

End Namespace
