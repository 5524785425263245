Public Class Contact
    Public Property Name As String
    Public Property Street As String
    Public Property HouseNumber As String
    Public Property PostalCode As String
    Public Property City As String
    Public Property Country As String
    Public Property AddressType As ContactAddressType

    ''' <summary>
    ''' S is a structured address (street, house number, postal code, city); K is a combined one,
    ''' whose two address lines are held in Street and HouseNumber.
    ''' </summary>
    Public Enum ContactAddressType
        S = 0
        K = 1
    End Enum

    ''' <summary>
    ''' The address lines: index 0 is Street and index 1 is HouseNumber. Any other index reads as
    ''' an empty string.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer) As String
        Get
            Select Case index
                Case 0
                    Return Street
                Case 1
                    Return HouseNumber
            End Select
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' All text fields start as empty strings, and the address type starts as S.
    ''' </summary>
    Public Sub New()
        Name = ""
        Street = ""
        HouseNumber = ""
        PostalCode = ""
        City = ""
        Country = ""
        AddressType = ContactAddressType.S
    End Sub
End Class
