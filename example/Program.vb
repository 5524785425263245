''' <summary>
''' Does a COM client's part through ObreLio's wrappers on one shared generator, then saves the
''' slip and its QR code into the folder given as the first argument.
''' </summary>
Module Program
    Sub Main(args As String())
        ' Each ObreLio wrapper below is built on this one generator, and the values set through
        ' the wrappers end up in the generator's fields, as ObreLioTests checks by decoding the QR
        ' code.
        Dim generator As New SolbeVo.QRBillGenerator
        ' The creditor has no wrapper here and is filled on the generator itself; the spaces in
        ' the account are left out of the QR content.
        generator.Creditor.Account = "CH44 3199 9123 0008 8901 2"
        generator.Creditor.Name = "Robert Schneider AG"
        generator.Creditor.Street = "Rue du Lac"
        generator.Creditor.HouseNumber = "1268"
        generator.Creditor.PostalCode = "2501"
        generator.Creditor.City = "Biel"
        generator.Creditor.Country = "CH"

        Dim payment As New ObreLio.Payment(generator)
        payment.Amount = 1949.75
        payment.Currency = ObreLio.Payment.PaymentCurrency.CHF

        Dim debtor As New ObreLio.Debtor(generator)
        ' With K, the name is followed by two free address lines; here one holds street and
        ' number, the other postal code and city.
        debtor.AddressType = ObreLio.Debtor.DebtorAddressType.K
        debtor.Name = "Pia-Maria Rutschmann-Schnyder"
        debtor.AddressLine(0) = "Grosse Marktgasse 28"
        debtor.AddressLine(1) = "9400 Rorschach"
        debtor.Country = "CH"

        Dim ultimateCreditor As New ObreLio.UltimateCreditor(generator)
        ultimateCreditor.Name = "Pia Rutschmann"
        ultimateCreditor.Street = "Marktgasse"
        ultimateCreditor.HouseNumber = "28"
        ultimateCreditor.PostalCode = "9400"
        ultimateCreditor.City = "Rorschach"
        ultimateCreditor.Country = "CH"

        Dim reference As New ObreLio.Reference(generator)
        reference.Type = ObreLio.Reference.ReferenceType.QRR
        reference.Number = "210000000003139471430009017"

        Dim license As New ObreLio.License(generator)
        license.Name = "Example Ltd"
        license.Key = "EXAMPLE-KEY"

        ' args(0) must name a folder, and running with no argument makes this indexing throw;
        ' SaveQRBill creates the folder if it is missing.
        Dim billPath As String = System.IO.Path.Combine(args(0), "qrbill.png")
        Dim codePath As String = System.IO.Path.Combine(args(0), "qrcode.png")
        generator.SaveQRBill(billPath)
        generator.SaveQRCode(codePath)
        Console.WriteLine(billPath)
        Console.WriteLine(codePath)
    End Sub
End Module
