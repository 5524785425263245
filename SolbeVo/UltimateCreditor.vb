''' <summary>
''' Extends Contact with a flag marking it the same as the creditor, false by default.
''' </summary>
Public Class UltimateCreditor
    Inherits Contact


    Public Sub New()
        SameAsCreditor = False
    End Sub

    Public Property SameAsCreditor As Boolean

End Class
