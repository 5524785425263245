''' <summary>
''' A contact that also carries an account, which starts as an empty string.
''' </summary>
Public Class Creditor
    Inherits Contact

    Public Property Account As String

    Public Sub New()
        Account = ""
    End Sub
End Class
