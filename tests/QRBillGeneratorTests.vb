Imports System.Drawing
Imports System.IO
Imports SolbeVo
Imports Xunit

Public Class QRBillGeneratorTests

    ''' <summary>
    ''' Fills a structured creditor; the account is given with spaces, which the encoded payload
    ''' leaves out.
    ''' </summary>
    Private Shared Sub FillCreditor(generator As QRBillGenerator)
        generator.Creditor.Account = "CH44 3199 9123 0008 8901 2"
        generator.Creditor.Name = "Robert Schneider AG"
        generator.Creditor.Street = "Rue du Lac"
        generator.Creditor.HouseNumber = "1268"
        generator.Creditor.PostalCode = "2501"
        generator.Creditor.City = "Biel"
        generator.Creditor.Country = "CH"
    End Sub

    <Fact>
    Public Sub GetQRBill_DrawsTheBoundaryLinesWhenAskedAndTheDemoMarkWhateverTheLicence()
        Dim generator As New QRBillGenerator
        FillCreditor(generator)
        generator.License.Name = "Any Customer"
        generator.License.Key = "ANY-KEY-1234"
        ' The horizontal strip spans the full 2480-pixel width at y 43, and the vertical one runs
        ' at x 732 from y 44 down to the bottom edge, since 44 + 1240 = 1284.
        Dim horizontalLine As New Rectangle(0, 43, 2480, 1)
        Dim verticalLine As New Rectangle(732, 44, 1, 1240)

        ' With False the slip keeps its full 2480 × 1284 size; the cropping theory below passes
        ' True.
        Using slip As Bitmap = generator.GetQRBill(False)
            Assert.Equal(New Size(2480, 1284), slip.Size)
            Assert.True(CountPixels(slip, horizontalLine, AddressOf IsDark) > 2400)
            Assert.True(CountPixels(slip, verticalLine, AddressOf IsDark) > 1200)
            ' Red pixels anywhere on the slip stand for the Demo mark, which is expected even
            ' though a licence name and key are set.
            Assert.True(CountPixels(slip, New Rectangle(0, 0, 2480, 1284), AddressOf IsRed) > 500)
        End Using

        ' Only this flag changes, so the same two strips are checked again; the bound of 100
        ' allows a few dark pixels to remain in them.
        generator.BoundaryLines = False
        Using slip As Bitmap = generator.GetQRBill(False)
            Assert.True(CountPixels(slip, horizontalLine, AddressOf IsDark) < 100)
            Assert.True(CountPixels(slip, verticalLine, AddressOf IsDark) < 100)
        End Using
    End Sub

    ''' <summary>
    ''' Each row adds one mark. The boundary lines add 65 pixels of height (1064 to 1129), the
    ''' scissors 32 and the separation instruction 5. The cropped width stays 2356, which is 124
    ''' less than the full slip.
    ''' </summary>
    <Theory>
    <InlineData(False, False, False, 1064)>
    <InlineData(True, False, False, 1129)>
    <InlineData(True, True, False, 1161)>
    <InlineData(True, True, True, 1166)>
    Public Sub GetQRBill_CropsToTheMarksThatAreDrawn(boundaryLines As Boolean, scissorsSymbol As Boolean, separationInstruction As Boolean, height As Integer)
        Dim generator As New QRBillGenerator
        generator.BoundaryLines = boundaryLines
        generator.ScissorsSymbol = scissorsSymbol
        generator.SeparationInstruction = separationInstruction

        Using slip As Bitmap = generator.GetQRBill(True)
            Assert.Equal(New Size(2356, height), slip.Size)
        End Using
    End Sub

    <Fact>
    Public Sub SaveQRBill_WritesTheSlipIntoAMissingFolderAndReportsAnUnwritableName()
        Dim generator As New QRBillGenerator
        ' The bills folder under a fresh temporary folder does not exist, so the save has to
        ' create it.
        Dim fileName As String = Path.Combine(NewFolder(), "bills", "bill.png")

        generator.SaveQRBill(fileName)

        Using saved As New Bitmap(fileName)
            Assert.Equal(New Size(2480, 1284), saved.Size)
        End Using

        ' The saved file stands where a folder is needed, so nothing can be written below it.
        Dim unwritable As String = Path.Combine(fileName, "bill.png")
        ' ThrowsAny also accepts exceptions derived from IOException, and the next check makes
        ' sure that no file was left behind.
        Assert.ThrowsAny(Of IOException)(Sub() generator.SaveQRBill(unwritable))
        Assert.False(File.Exists(unwritable))
    End Sub

    <Fact>
    Public Sub SaveQRCode_EncodesTheFieldsLineByLine()
        Dim generator As New QRBillGenerator
        FillCreditor(generator)
        ' With K, Street and HouseNumber hold the two address lines, and the expected payload has
        ' a blank postal code and city.
        generator.UltimateCreditor.AddressType = Contact.ContactAddressType.K
        generator.UltimateCreditor.Name = "Pia Rutschmann"
        generator.UltimateCreditor.Street = "Marktgasse 28"
        generator.UltimateCreditor.HouseNumber = "9400 Rorschach"
        generator.UltimateCreditor.Country = "CH"
        ' 1234.5 is expected as 1234.50, with two decimals and a point.
        generator.Payment.Amount = 1234.5
        generator.Payment.Currency = Payment.PaymentCurrency.EUR
        generator.Debtor.Name = "Pia-Maria Rutschmann-Schnyder"
        generator.Debtor.Street = "Grosse Marktgasse"
        generator.Debtor.HouseNumber = "28"
        generator.Debtor.PostalCode = "9400"
        generator.Debtor.City = "Rorschach"
        generator.Debtor.Country = "CH"
        generator.Reference.Type = Reference.ReferenceType.SCOR
        generator.Reference.Number = "RF18 5390 0754 7034"
        generator.AdditionalInformation.UnstructuredMessage = "Order of 15 June"
        generator.AdditionalInformation.BillInformation = "//S1/10/10201409/11/190512"
        ' Both scheme slots are filled, so two lines follow the bill information; in the next test
        ' the slots are empty and the payload ends at the bill information.
        generator.AlternativeSchemes(0) = "eBill/B/41010560425610173"
        generator.AlternativeSchemes(1) = "Name AV2: 1234"
        Dim fileName As String = Path.Combine(NewFolder(), "code.png")

        ' A culture with a decimal comma must not change the amount's point.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            generator.SaveQRCode(fileName)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try

        ' Expected order: header and account, creditor, ultimate creditor, amount and currency,
        ' debtor, reference type and number, message, the EPD trailer, bill information, then the
        ' schemes.
        Assert.Equal(String.Join(vbCrLf, {"SPC", "0200", "1", "CH4431999123000889012",
                                          "S", "Robert Schneider AG", "Rue du Lac", "1268", "2501", "Biel", "CH",
                                          "K", "Pia Rutschmann", "Marktgasse 28", "9400 Rorschach", "", "", "CH",
                                          "1234.50", "EUR",
                                          "S", "Pia-Maria Rutschmann-Schnyder", "Grosse Marktgasse", "28", "9400", "Rorschach", "CH",
                                          "SCOR", "RF18539007547034",
                                          "Order of 15 June", "EPD", "//S1/10/10201409/11/190512",
                                          "eBill/B/41010560425610173", "Name AV2: 1234"}),
                     DecodeQRCode(fileName))
    End Sub

    <Fact>
    Public Sub SaveQRCode_RepeatsTheCreditorAndLeavesBlankLinesForWhatIsMissing()
        Dim generator As New QRBillGenerator
        FillCreditor(generator)
        ' The creditor is marked K but keeps structured values, and the expected payload still
        ' carries every field, postal code and city included.
        generator.Creditor.AddressType = Contact.ContactAddressType.K
        ' The ultimate creditor block is expected to repeat the creditor's, and this name is
        ' expected not to appear.
        generator.UltimateCreditor.SameAsCreditor = True
        generator.UltimateCreditor.Name = "Not Encoded"
        ' The amount is left at 0 and encodes as a blank line, and the currency defaults to CHF.
        ' The debtor has no name and gives seven blank lines, and NON leaves the number line
        ' blank.
        generator.Reference.Type = Reference.ReferenceType.NON
        Dim fileName As String = Path.Combine(NewFolder(), "code.png")

        generator.SaveQRCode(fileName)

        Assert.Equal(String.Join(vbCrLf, {"SPC", "0200", "1", "CH4431999123000889012",
                                          "K", "Robert Schneider AG", "Rue du Lac", "1268", "2501", "Biel", "CH",
                                          "K", "Robert Schneider AG", "Rue du Lac", "1268", "2501", "Biel", "CH",
                                          "", "CHF",
                                          "", "", "", "", "", "", "",
                                          "NON", "",
                                          "", "EPD", ""}),
                     DecodeQRCode(fileName))
    End Sub

    <Fact>
    Public Sub SaveQRCode_EncodesTheGivenContentInsteadOfTheFields()
        Dim generator As New QRBillGenerator
        FillCreditor(generator)
        Dim fileName As String = Path.Combine(NewFolder(), "code.png")

        generator.SaveQRCode(fileName, "Any content")

        Assert.Equal("Any content", DecodeQRCode(fileName))

        ' Content beyond a QR code's capacity is reported, not drawn as a blank code.
        Assert.Throws(Of QRCoder.Exceptions.DataTooLongException)(Function() generator.GetQRCode(New String("x"c, 3000)))
    End Sub

    <Fact>
    Public Sub ReferenceNumber_IsGroupedByItsType()
        ' A fresh reference groups its number as QRR does: two digits, then blocks of five.
        Dim reference As Reference = New QRBillGenerator().Reference

        reference.Number = "210000000003139471430009017"
        Assert.Equal("21 00000 00003 13947 14300 09017", reference.Number)
        ' Setting the grouped text again gives the same grouping, so the spaces are removed before
        ' the number is regrouped.
        reference.Number = reference.Number
        Assert.Equal("21 00000 00003 13947 14300 09017", reference.Number)

        ' A number set before its type is grouped again for the new type.
        reference.Type = Reference.ReferenceType.SCOR
        ' SCOR groups in fours from the left, so 27 digits make six full groups and a last group
        ' of 3.
        Assert.Equal("2100 0000 0003 1394 7143 0009 017", reference.Number)
        ' The spaces are dropped first, which leaves 16 characters in four groups of four.
        reference.Number = "RF185 39007 547034"
        Assert.Equal("RF18 5390 0754 7034", reference.Number)
        reference.Number = ""
        Assert.Equal("", reference.Number)

        reference.Type = Reference.ReferenceType.NON
        ' Under NON the text is kept as given, double space included.
        reference.Number = "any  text"
        Assert.Equal("any  text", reference.Number)
    End Sub
End Class
