Imports System.IO
Imports Xunit

Public Class ObreLioTests

    <Fact>
    Public Sub Wrappers_SetTheSharedGeneratorsFieldsThatTheQRCodeEncodes()
        ' Mixes wrappers with a creditor field set directly, all on one generator.
        Dim generator As New SolbeVo.QRBillGenerator
        generator.Creditor.Account = "CH44 3199 9123 0008 8901 2"
        Dim payment As New ObreLio.Payment(generator)
        payment.Amount = 50
        payment.Currency = ObreLio.Payment.PaymentCurrency.EUR
        Dim debtor As New ObreLio.Debtor(generator)
        debtor.AddressType = ObreLio.Debtor.DebtorAddressType.K
        debtor.Name = "Pia-Maria Rutschmann-Schnyder"
        debtor.AddressLine(0) = "Grosse Marktgasse 28"
        debtor.AddressLine(1) = "9400 Rorschach"
        ' Index 2 lies past the two address lines, so the value is dropped and reads back empty,
        ' as asserted below.
        debtor.AddressLine(2) = "Dropped"
        debtor.Country = "CH"
        Dim ultimateCreditor As New ObreLio.UltimateCreditor(generator)
        ultimateCreditor.Name = "Pia Rutschmann"
        ultimateCreditor.AddressLine(0) = "Marktgasse"
        ultimateCreditor.AddressLine(1) = "28"
        ultimateCreditor.PostalCode = "9400"
        ultimateCreditor.City = "Rorschach"
        ultimateCreditor.Country = "CH"
        Dim reference As New ObreLio.Reference(generator)
        reference.Type = ObreLio.Reference.ReferenceType.QRR
        reference.Number = "210000000003139471430009017"
        Dim fileName As String = Path.Combine(NewFolder(), "code.png")

        generator.SaveQRCode(fileName)

        Assert.Equal("", debtor.AddressLine(2))
        ' A creditor that has only an account, with no name, is expected as seven blank lines, its
        ' type included. The K debtor leaves postal code and city blank, and the amount carries
        ' two decimals. No alternative scheme line follows the bill information.
        Assert.Equal(String.Join(vbCrLf, {"SPC", "0200", "1", "CH4431999123000889012",
                                          "", "", "", "", "", "", "",
                                          "S", "Pia Rutschmann", "Marktgasse", "28", "9400", "Rorschach", "CH",
                                          "50.00", "EUR",
                                          "K", "Pia-Maria Rutschmann-Schnyder", "Grosse Marktgasse 28", "9400 Rorschach", "", "", "CH",
                                          "QRR", "210000000003139471430009017",
                                          "", "EPD", ""}),
                     DecodeQRCode(fileName))
    End Sub
End Class
