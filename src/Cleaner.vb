Imports ConversionStorage

''' <summary>
''' Removes from source text the characters that the destination's varchar columns can't hold.
''' </summary>
Public Class Cleaner

    ''' <summary>
    ''' Returns text without its control, format, surrogate, private-use and unassigned characters
    ''' (Unicode's "Other" categories, such as tab, line breaks, NUL or a byte-order mark). When any
    ''' were removed, one Invalid Character entry with the original and the cleaned text is added to
    ''' logs. Nothing or empty text is returned as it is.
    ''' </summary>
    Public Shared Function cleanText(ByVal text As String, _
                                     ByVal logs As List(Of Domain.ConversionLog), _
                                     ByVal template As Domain.ConversionLog) As String
        If String.IsNullOrEmpty(text) Then Return text

        Dim sb As New System.Text.StringBuilder(text.Length)
        For Each c As Char In text
            ' Every character of the "Other" categories is dropped; letters, digits, punctuation,
            ' symbols and spaces of any script are kept.
            Select Case Char.GetUnicodeCategory(c)
                Case Globalization.UnicodeCategory.Control, Globalization.UnicodeCategory.Format, _
                     Globalization.UnicodeCategory.Surrogate, Globalization.UnicodeCategory.PrivateUse, _
                     Globalization.UnicodeCategory.OtherNotAssigned
                Case Else
                    sb.Append(c)
            End Select
        Next

        Dim cleaned As String = sb.ToString()
        If cleaned <> text Then
            logs.Add(ConversionLogWriter.CreateLogEntry(template, "Removed characters the destination can't hold", Nothing, _
                                                        cleaned, text, GlobalMethods.EventType.Invalid_Character))
        End If

        Return cleaned
    End Function

End Class
