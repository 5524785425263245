Public Class Payment
    ''' <summary>
    ''' 0 means that no amount is given.
    ''' </summary>
    Public Property Amount As Double
    Public Property Currency As PaymentCurrency

    ''' <summary>
    ''' The member name is the currency code that is drawn and encoded.
    ''' </summary>
    Public Enum PaymentCurrency
        CHF = 0
        EUR = 1
    End Enum
End Class
