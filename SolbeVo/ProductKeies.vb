''' <summary>
''' Holds one product key's customer, product and purchase details as settable properties, while the
''' module's shared dictionary maps short code strings to product display names.
''' </summary>
Class ProductKeyInformations
    Public Property CustomerName As String
    Public Property CustomerMail As String
    Public Property ProductKey As String
    Public Property ProgCode As String
    Public Property Quantity As Integer
    Public Property BuyDate As Date
    Public Property TestDays As Integer
    Public Property Type As String
    Public Property ProgName As String
    Public Property PrivateScope As Boolean
End Class

Module ProductKeys
    ''' <summary>
    ''' Indexing with a code that is not listed, such as "97", throws KeyNotFoundException, so
    ''' TryGetValue or ContainsKey avoids that.
    ''' </summary>
    Public ProductKeysDictionary As New Dictionary(Of String, String) From {
        {"98", "QRBill-Generator Library 2.7"},
        {"99", "QRBill-Generator Library"}}
End Module
