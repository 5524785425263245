''' <summary>
''' A contact type that adds no members of its own to Contact.
''' </summary>
Public Class Debtor
    Inherits Contact

End Class
