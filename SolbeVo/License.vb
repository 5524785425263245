''' <summary>
''' Holds a key and a name, both starting as empty strings.
''' </summary>
Public Class License
    Public Property Key As String
    Public Property Name As String

    Public Sub New()
        Key = ""
        Name = ""
    End Sub
End Class
