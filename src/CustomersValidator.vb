Imports ConversionStorage

''' <summary>
''' Turns a source customer into a Domain.Customer. The caller cleans the text first.
''' </summary>
Public Class CustomersValidator

    Private mCustomer As New Domain.Customer

    ''' <summary>Sets the customer's name.</summary>
    Public Sub setName(ByVal value As String)
        mCustomer.Name = value
    End Sub

    ''' <summary>Sets the first address line.</summary>
    Public Sub setAddress1(ByVal value As String)
        mCustomer.Address1 = value
    End Sub

    ''' <summary>Sets the second address line.</summary>
    Public Sub setAddress2(ByVal value As String)
        mCustomer.Address2 = value
    End Sub

    ''' <summary>Sets the city.</summary>
    Public Sub setCity(ByVal value As String)
        mCustomer.City = value
    End Sub

    ''' <summary>Sets the state.</summary>
    Public Sub setState(ByVal value As String)
        mCustomer.State = value
    End Sub

    ''' <summary>Sets the zip code.</summary>
    Public Sub setZip(ByVal value As String)
        mCustomer.Zip = value
    End Sub

    ''' <summary>Sets the phone number.</summary>
    Public Sub setPhone(ByVal value As String)
        mCustomer.Phone = value
    End Sub

    ''' <summary>Sets the fax number.</summary>
    Public Sub setFax(ByVal value As String)
        mCustomer.Fax = value
    End Sub

    ''' <summary>Sets the e-mail address.</summary>
    Public Sub setEMail(ByVal value As String)
        mCustomer.EMail = value
    End Sub

    ''' <summary>Sets the contact person.</summary>
    Public Sub setContact(ByVal value As String)
        mCustomer.Contact = value
    End Sub

    ''' <summary>Sets the source's customer code.</summary>
    Public Sub setExternalID(ByVal value As String)
        mCustomer.ExternalID = value
    End Sub

    ''' <summary>Sets whether the customer is a credit customer, from the source's CreditCustomer text.</summary>
    Public Sub setCredit(ByVal value As String)
        mCustomer.Credit = IsYes(value)
    End Sub

    ''' <summary>Sets whether the customer is a debit customer, from the source's DebitCustomer text.</summary>
    Public Sub setDebit(ByVal value As String)
        mCustomer.Debit = IsYes(value)
    End Sub

    ''' <summary>
    ''' Reads a source flag: "T", "Y", "True", "Yes" or "1" in any case give True; anything
    ''' else, empty text included, gives False.
    ''' </summary>
    Private Shared Function IsYes(ByVal value As String) As Boolean
        Select Case (value & "").Trim().ToUpperInvariant()
            Case "T", "Y", "TRUE", "YES", "1"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the customer.
    ''' </summary>
    Public Function Validate() As Domain.Customer
        Return mCustomer
    End Function

End Class
