''' <summary>
''' Stand-in for the product-key decoder, which is not part of this source. It accepts no key:
''' Decode returns Nothing for every name and key, so every slip and QR code carries the Demo mark.
''' </summary>
Class ProductKeyDecoder
    Public Function Decode(ByVal name As String, ByVal key As String) As ProductKeyInformations
        Return Nothing
    End Function
End Class
