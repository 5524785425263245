''' <summary>
''' Holds the unstructured message and bill information, both starting as empty strings.
''' </summary>
Public Class AdditionalInformation
    Public Property UnstructuredMessage As String
    Public Property BillInformation As String

    Public Sub New()
        UnstructuredMessage = ""
        BillInformation = ""
    End Sub
End Class
