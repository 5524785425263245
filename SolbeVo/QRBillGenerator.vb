' Renders a Swiss QR-bill payment slip as a 300 dpi bitmap and builds the text payload of its QR
' code. Callers fill the creditor, debtor, payment, reference and other sub-objects through the
' read-only properties, set the layout flags, then call GetQRBill or one of the two Save methods.
' GetQRBill draws the receipt column and then the payment column with GDI+. To place the code it
' asks GetQRCodeContent for the payload and passes that to GetQRCode, which turns it into a square
' image. Both drawing methods call CheckLicense and overlay a red "Demo" mark when it returns
' False. Every caption comes from one translation table selected by Language.
Imports System.Drawing
Imports System.Text
Imports QRCoder

Public Class QRBillGenerator

#Region "  ENUMS  "

    ''' <summary>
    ''' Each member name becomes a font family name through ToString("F") in GetQRBill and
    ''' GetQRCode. A member added here must therefore be spelled exactly like a family that GDI+ can
    ''' find on the machine.
    ''' </summary>
    Public Enum QRBillFont
        Arial = 0
        Helvetica = 1
    End Enum

    ''' <summary>
    ''' The numeric values 0 to 3 are also the keys of m_translations. A language added here needs a
    ''' matching entry there, or every caption lookup in GetQRBill throws KeyNotFoundException,
    ''' which that method's catch then shows in a message box.
    ''' </summary>
    Public Enum QRBillLanguage
        English = 0
        French = 1
        German = 2
        Italian = 3
    End Enum

#End Region

#Region "  PROPERTIES  "

    ''' <summary>
    ''' The sub-objects are created once per generator and are exposed only through read-only
    ''' properties, so callers fill them in place rather than replacing them. The same instances
    ''' feed both the drawn slip and the QR payload, so the two can only differ if a field changes
    ''' between the calls.
    ''' </summary>
    Private m_additionalInformation As New AdditionalInformation
    Private m_alternativeSchemes As New AlternativeSchemes
    ''' <summary>
    ''' Defaults to True. While it is set, the horizontal line at 43 px and the vertical divider are
    ''' drawn, and cropping starts at row 43 so the horizontal line stays in the image.
    ''' </summary>
    Private m_boundaryLines As Boolean = True
    Private m_creditor As New Creditor
    Private m_debtor As New Debtor
    ''' <summary>
    ''' Arial unless changed. The value is read by name when the fonts are created, not as a number.
    ''' </summary>
    Private m_font As QRBillFont = QRBillFont.Arial
    ''' <summary>
    ''' German is the default caption language. The value picks the caption list in m_translations.
    ''' </summary>
    Private m_language As QRBillLanguage = QRBillLanguage.German
    Private m_license As New License
    Private m_payment As New Payment
    ''' <summary>
    ''' In millimetres. The offset moves the receipt column's left edge right and narrows its wrap
    ''' width by the same amount, so its right edge stays at 57 mm. In the payment column the x of
    ''' 118 mm stays fixed and only the width shrinks. Example: 2.0 puts receipt text at 7 mm with
    ''' 50 mm of width, and gives the payment column 85 mm. The empty-box images ignore the offset.
    ''' </summary>
    Private m_printerOffset As Double = 0.0
    Private m_reference As New Reference
    ''' <summary>
    ''' Off by default. When set, two scissor images are drawn and cropping keeps more of the top
    ''' strip.
    ''' </summary>
    Private m_scissorsSymbol As Boolean
    ''' <summary>
    ''' Off by default. When set, the caption at index 8 is drawn in the strip above the horizontal
    ''' line. Of the three crop options it keeps the most of the top.
    ''' </summary>
    Private m_separationInstruction As Boolean
    ''' <summary>
    ''' Keys are the language numbers. Each lookup passes m_language, and both sides reach the
    ''' String key type through VB's implicit conversion. GetQRBill reads each list by position: 0
    ''' payment header, 1 account, 2 reference, 3 additional information, 4 currency, 5 amount, 6
    ''' receipt title, 7 acceptance point, 8 separation text, 9 payable by, 10 payable by with blank
    ''' box. Every list must keep this order and length.
    ''' </summary>
    Private m_translations As New Dictionary(Of String, List(Of String)) From {
        {CInt(QRBillLanguage.English), New List(Of String) From {"Payment part", "Account / Payable to", "Reference",
                                                                 "Additional information", "Currency", "Amount",
                                                                 "Receipt", "Acceptance Point",
                                                                 "Separate before paying in",
                                                                 "Payable by", "Payable by (name/address)",
                                                                 "In favour of"}},
        {CInt(QRBillLanguage.French), New List(Of String) From {"Section paiement", "Compte / Payable à", "Référence",
                                                                "Informations supplémentaires", "Monnaie", "Montant",
                                                                "Récépissé", "Point de dépôt",
                                                                "A détacher avant le versement",
                                                                "Payable par", "Payable par (nom/adresse)",
                                                                "En faveur de"}},
        {CInt(QRBillLanguage.German), New List(Of String) From {"Zahlteil", "Konto / Zahlbar an", "Referenz",
                                                                "Zusätzliche Informationen", "Währung", "Betrag",
                                                                "Empfangsschein", "Annahmestelle",
                                                                "Vor der Einzahlung abzutrennen",
                                                                "Zahlbar durch", "Zahlbar durch (Name/Adresse)",
                                                                "Zugunsten"}},
        {CInt(QRBillLanguage.Italian), New List(Of String) From {"Sezione pagamento", "Conto / Pagabile a",
                                                                 "Riferimento", "Informazioni supplementari", "Valuta",
                                                                 "Importo", "Ricevuta", "Punto di accettazione",
                                                                 "Da staccare prima del versamento",
                                                                 "Pagabile da", "Pagabile da (nome/indirizzo)",
                                                                 "A favore di"}}}
    ''' <summary>
    ''' GetQRCodeContent reads this object only when SameAsCreditor is False. Otherwise the creditor
    ''' block is written a second time in its place.
    ''' </summary>
    Private m_ultimateCreditor As New UltimateCreditor

    Public ReadOnly Property AdditionalInformation As AdditionalInformation
        Get
            Return m_additionalInformation
        End Get
    End Property

    Public ReadOnly Property AlternativeSchemes As AlternativeSchemes
        Get
            Return m_alternativeSchemes
        End Get
    End Property

    Public Property BoundaryLines As Boolean
        Get
            Return m_boundaryLines
        End Get
        Set(ByVal value As Boolean)
            m_boundaryLines = value
        End Set
    End Property

    Public ReadOnly Property Creditor As Creditor
        Get
            Return m_creditor
        End Get
    End Property

    Public ReadOnly Property Debtor As Debtor
        Get
            Return m_debtor
        End Get
    End Property

    Public Property Font As QRBillFont
        Get
            Return m_font
        End Get
        Set(ByVal value As QRBillFont)
            m_font = value
        End Set
    End Property

    Public Property Language As QRBillLanguage
        Get
            Return m_language
        End Get
        Set(ByVal value As QRBillLanguage)
            m_language = value
        End Set
    End Property

    Public ReadOnly Property License As License
        Get
            Return m_license
        End Get
    End Property

    Public ReadOnly Property Payment As Payment
        Get
            Return m_payment
        End Get
    End Property

    Public Property PrinterOffset As Double
        Get
            Return m_printerOffset
        End Get
        Set(ByVal value As Double)
            m_printerOffset = value
        End Set
    End Property

    Public ReadOnly Property Reference As Reference
        Get
            Return m_reference
        End Get
    End Property

    Public Property ScissorsSymbol As Boolean
        Get
            Return m_scissorsSymbol
        End Get
        Set(ByVal value As Boolean)
            m_scissorsSymbol = value
        End Set
    End Property

    Public Property SeparationInstruction As Boolean
        Get
            Return m_separationInstruction
        End Get
        Set(ByVal value As Boolean)
            m_separationInstruction = value
        End Set
    End Property

    Public ReadOnly Property UltimateCreditor As UltimateCreditor
        Get
            Return m_ultimateCreditor
        End Get
    End Property

#End Region

#Region "  METHODS  "

    ''' <summary>
    ''' Draws the whole slip top to bottom on one bitmap. It sets fonts and a white 2480 × 1284 px
    ''' canvas, draws the pixel-based top strip and lines, then switches to millimetres. The receipt
    ''' column (x 5–57 mm) and the payment column (x 67 and 118 mm) are laid out with a running
    ''' cursor, paddingY. Each block is measured, drawn, and the cursor advanced by its height, with
    ''' fixed minimum heights for the amount and later sections. Scissors, the demo mark and the
    ''' optional crop come last. The caller owns and must dispose the returned bitmap.
    ''' </summary>
    Public Function GetQRBill(ByVal cropImage As Boolean) As Bitmap

        Dim fontFamily As String = String.Empty

        Dim fontTitle As Font = Nothing
        Dim fontFieldLabelHeight As Single = 0.0
        Dim fontFieldLabel As Font = Nothing
        Dim fontFieldText As Font = Nothing
        ' Single.MinValue is only a placeholder. Each of these values is assigned before its first
        ' use below.
        Dim paddingX As Single = Single.MinValue
        Dim paddingY As Single = Single.MinValue
        Dim width As Single = Single.MinValue
        Dim fontHeaderText As Font = Nothing
        Dim fontInformationTextHeight As Single = 0.0
        Dim fontInformationText As Font = Nothing
        Dim fontInformationHeaderText As Font = Nothing
        Dim fontSubInformationText As Font = Nothing
        Dim fontSubInformationHeaderText As Font = Nothing
        Dim fontSubHeaderText As Font = Nothing

        Dim qrBill As Bitmap = Nothing
        Dim qrBillGraphic As Graphics = Nothing
        Dim rectangle As New RectangleF
        Dim stringFormat As StringFormat = Nothing

        Dim informations() As String = Nothing
        Dim informationHeader As String = String.Empty
        Dim informationText As String = String.Empty

        Dim cropRectangle As New Rectangle
        Dim uncroppedQrBill As Bitmap = Nothing

        Try
            ' Here "Font" is the QRBillFont property of this class, while "New Font" below is the
            ' System.Drawing type. ToString("F") yields the member name, such as "Arial", which is
            ' used as the family name.
            fontFamily = Font.ToString("F")

            ' Every size is in points, so the fonts scale with the bitmap's 300 dpi once drawing
            ' switches to millimetres.
            fontTitle = New Font(fontFamily, 6, FontStyle.Bold, GraphicsUnit.Point)

            ' 3.175 mm equals 9 pt (9 × 25.4 / 72). It is used as the blank gap after each receipt
            ' block instead of a measured text height.
            fontFieldLabelHeight = 3.175
            fontFieldLabel = New Font(fontFamily, 8, FontStyle.Regular, GraphicsUnit.Point)

            fontFieldText = New Font(fontFamily, 11, FontStyle.Bold, GraphicsUnit.Point)

            fontHeaderText = New Font(fontFamily, 8, FontStyle.Bold, GraphicsUnit.Point)

            ' 3.881 mm is about 11 pt (11 × 25.4 / 72 ≈ 3.8806). It is the blank gap after each
            ' block in the payment column, just as 3.175 is on the receipt side.
            fontInformationTextHeight = 3.881
            fontInformationText = New Font(fontFamily, 10, FontStyle.Regular, GraphicsUnit.Point)

            fontInformationHeaderText = New Font(fontFamily, 11, FontStyle.Bold, GraphicsUnit.Point)

            fontSubInformationText = New Font(fontFamily, 7, FontStyle.Regular, GraphicsUnit.Point)

            fontSubInformationHeaderText = New Font(fontFamily, 7, FontStyle.Bold, GraphicsUnit.Point)

            ' This 64 pt bold face is used only for the large red "Demo" mark over the payment
            ' part.
            fontSubHeaderText = New Font(fontFamily, 64, FontStyle.Bold, GraphicsUnit.Point)

            ' At 300 dpi, 2480 × 1284 px is about 210 × 108.7 mm. The slip proper begins below the
            ' horizontal line at 43 px (about 3.6 mm), which leaves 1241 px, about 105 mm, for it.
            ' The strip above holds the separation text and the top scissors.
            qrBill = New Bitmap(2480, 1284)
            qrBill.SetResolution(300, 300)

            ' The page unit stays Pixel until the switch below, so the separation text and both
            ' boundary lines are placed in bitmap pixels.
            qrBillGraphic = Graphics.FromImage(qrBill)
            qrBillGraphic.PageUnit = GraphicsUnit.Pixel
            qrBillGraphic.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            qrBillGraphic.InterpolationMode = Drawing2D.InterpolationMode.High
            qrBillGraphic.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            qrBillGraphic.SmoothingMode = Drawing2D.SmoothingMode.None
            qrBillGraphic.PixelOffsetMode = Drawing2D.PixelOffsetMode.None

            ' A new Bitmap starts fully transparent. Clearing to white gives the saved image an
            ' opaque background.
            qrBillGraphic.Clear(Color.White)

            If m_separationInstruction Then
                ' 794 px is about 67.2 mm from the left, at the very top of the strip above the
                ' line. The rectangle is exactly the measured text size, so the caption is drawn
                ' on one line.
                rectangle = New RectangleF(794, 0, qrBillGraphic.MeasureString(m_translations(m_language)(8), fontHeaderText).Width, qrBillGraphic.MeasureString(m_translations(m_language)(8), fontHeaderText).Height)
                qrBillGraphic.DrawString(m_translations(m_language)(8),
                                         fontHeaderText,
                                         New SolidBrush(Color.Black),
                                         rectangle)
            End If

            If m_boundaryLines Then
                ' The vertical line at x 732 px (about 62 mm) runs from the horizontal line to the
                ' bottom edge. It lies between the receipt column, which ends at 57 mm, and the
                ' payment column, which starts at 67 mm.
                qrBillGraphic.DrawLine(New Pen(Color.Black, 1), New Point(0, 43), New Point(2480, 43))
                qrBillGraphic.DrawLine(New Pen(Color.Black, 1), New Point(732, 43), New Point(732, 1284))
            End If

            ' From here on every coordinate, width and MeasureString result is in millimetres.
            ' GDI+ converts using the bitmap's 300 dpi, so 1 mm is about 11.81 px. Example: y 8.6
            ' mm is about 101.6 px, roughly 5 mm below the line at 43 px.
            qrBillGraphic.PageUnit = GraphicsUnit.Millimeter


            'Receipt: Title
            paddingY = 8.6

            paddingX = 5 + m_printerOffset
            ' width is the wrap limit passed to MeasureString and DrawString for value lines. A
            ' value longer than this wraps, its measured height grows, and every later block moves
            ' down by that amount.
            width = 52 - m_printerOffset

            ' The title is drawn at a point rather than in a rectangle. paddingY is not advanced
            ' because the next block sets its own absolute start of 15.6 mm.
            qrBillGraphic.DrawString(m_translations(m_language)(6),
                                     fontFieldText,
                                     New SolidBrush(Color.Black),
                                     New PointF(paddingX, paddingY))

            'Receipt: Account / Payable to
            paddingY = 15.6

            ' Caption rectangles take their measured width and height, so a caption is never
            ' wrapped. Value rectangles further down use the fixed column width instead.
            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(1), fontTitle).Width,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(1), fontTitle).Height)

            qrBillGraphic.DrawString(m_translations(m_language)(1),
                                     fontTitle,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            ' This is the running-cursor pattern used throughout: draw a block in a rectangle at
            ' paddingY, then add its height. Reordering blocks changes their vertical order, and
            ' skipping one moves everything after it up.
            paddingY = paddingY + rectangle.Height

            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       width,
                                       qrBillGraphic.MeasureString(Creditor.Account, fontFieldLabel, width).Height)

            qrBillGraphic.DrawString(m_creditor.Account,
                                     fontFieldLabel,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            paddingY = paddingY + rectangle.Height

            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       width,
                                       qrBillGraphic.MeasureString(m_creditor.Name, fontFieldLabel, width).Height)

            qrBillGraphic.DrawString(m_creditor.Name,
                                     fontFieldLabel,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            paddingY = paddingY + rectangle.Height

            ' Only the S and K address types draw anything here. For any other value, no address
            ' lines are drawn between the name and the country.
            Select Case m_creditor.AddressType
                Case Contact.ContactAddressType.S
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor.Street & " " & m_creditor.HouseNumber, fontFieldLabel, width).Height)

                    qrBillGraphic.DrawString(m_creditor.Street & " " & m_creditor.HouseNumber,
                                             fontFieldLabel,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor.PostalCode & " " & m_creditor.City, fontFieldLabel, width).Height)

                    qrBillGraphic.DrawString(m_creditor.PostalCode & " " & m_creditor.City,
                                             fontFieldLabel,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

                ' For K the contact's default indexer supplies the two lines, items 0 and 1, in
                ' place of the separate street and city fields.
                Case Contact.ContactAddressType.K
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor(0), fontFieldLabel, width).Height)

                    qrBillGraphic.DrawString(m_creditor(0),
                                             fontFieldLabel,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor(1), fontFieldLabel, width).Height)

                    qrBillGraphic.DrawString(m_creditor(1),
                                             fontFieldLabel,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

            End Select

            ' The country line is skipped only when Country is exactly "CH". The comparison is
            ' case-sensitive under VB's default binary compare, so "ch" is still printed.
            If Not Creditor.Country = "CH" Then
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           width,
                                           qrBillGraphic.MeasureString(m_creditor.Country, fontFieldLabel, width).Height)

                qrBillGraphic.DrawString(m_creditor.Country,
                                         fontFieldLabel,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height
            End If

            ' This fixed 9 pt gap separates the creditor block from whatever follows.
            paddingY = paddingY + fontFieldLabelHeight

            'Receipt: Reference
            If Not String.IsNullOrEmpty(m_reference.Number) Then

                ' The whole reference block, including its caption and trailing gap, is skipped
                ' when Number is Nothing or empty. The debtor section then starts higher.
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(2), fontTitle).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(2), fontTitle).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(2),
                                         fontTitle,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           width,
                                           qrBillGraphic.MeasureString(m_reference.Number, fontFieldLabel, width).Height)

                qrBillGraphic.DrawString(m_reference.Number,
                                         fontFieldLabel,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                paddingY = paddingY + fontFieldLabelHeight

            End If


            'Receipt: Payable by
            If Not String.IsNullOrEmpty(m_debtor.City) Or
                    Not String.IsNullOrEmpty(m_debtor.Country) Or
                    Not String.IsNullOrEmpty(m_debtor.HouseNumber) Or
                    Not String.IsNullOrEmpty(m_debtor.Name) Or
                    Not String.IsNullOrEmpty(m_debtor.PostalCode) Or
                    Not String.IsNullOrEmpty(m_debtor.Street) Then
                ' The debtor block is drawn when at least one of the six text fields is non-empty;
                ' AddressType alone does not count. The same test chooses between the filled block
                ' and the blank box in the payment column, so both columns always agree.
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(9), fontTitle).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(9), fontTitle).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(9),
                                         fontTitle,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           width,
                                           qrBillGraphic.MeasureString(m_debtor.Name, fontFieldLabel, width).Height)

                qrBillGraphic.DrawString(m_debtor.Name,
                                         fontFieldLabel,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                Select Case m_debtor.AddressType
                    Case Contact.ContactAddressType.S

                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor.Street & " " & m_debtor.HouseNumber, fontFieldLabel, width).Height)

                        qrBillGraphic.DrawString(m_debtor.Street & " " & m_debtor.HouseNumber,
                                                 fontFieldLabel,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor.PostalCode & " " & m_debtor.City, fontFieldLabel, width).Height)

                        qrBillGraphic.DrawString(m_debtor.PostalCode & " " & m_debtor.City,
                                                 fontFieldLabel,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                    Case Contact.ContactAddressType.K

                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor(0), fontFieldLabel, width).Height)

                        qrBillGraphic.DrawString(m_debtor(0),
                                                 fontFieldLabel,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor(1), fontFieldLabel, width).Height)

                        qrBillGraphic.DrawString(m_debtor(1),
                                                 fontFieldLabel,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                End Select

                If Not Debtor.Country = "CH" Then
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_debtor.Country, fontFieldLabel, width).Height)

                    qrBillGraphic.DrawString(m_debtor.Country,
                                             fontFieldLabel,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height
                End If

                paddingY = paddingY + fontFieldLabelHeight

            Else
                ' With no debtor data, the caption at index 10 and a blank box image are drawn
                ' instead. paddingY is not advanced past the image, so the 71.6 mm floor that
                ' follows is what places the amount section below it.
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(10), fontTitle).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(10), fontTitle).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(10),
                                         fontTitle,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                qrBillGraphic.DrawImage(My.Resources.Field_Debtor_Receipt, 5.0F, paddingY)

            End If

            'Receipt:Amount
            If paddingY < 71.6 Then paddingY = 71.6

            ' The amount section starts at 71.6 mm at the earliest, so short content above does
            ' not pull it up. Example: if the debtor block ends at 64 mm the cursor jumps to 71.6;
            ' if it ends at 74 mm it stays there.
            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(4), fontTitle).Width,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(4), fontTitle).Height)

            qrBillGraphic.DrawString(m_translations(m_language)(4),
                                     fontTitle,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            ' The amount caption sits 1 mm to the right of the currency caption's measured width
            ' and 0.1 mm higher, on the same row.
            qrBillGraphic.DrawString(m_translations(m_language)(5),
                                     fontTitle,
                                     New SolidBrush(Color.Black),
                                     New PointF(rectangle.X + rectangle.Width + 1, rectangle.Y - 0.1))

            ' An Amount of exactly 0.0 means no amount was given. The receipt then shows a blank
            ' box instead of a number, and GetQRCodeContent writes an empty amount line.
            If Not m_payment.Amount = 0.0 Then
                paddingY = paddingY + rectangle.Height

                ' The rectangle has the currency caption's size, so the value drawn at its right
                ' edge plus 1 mm lines up under the amount caption.
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(4), fontTitle).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(4), fontTitle).Height)

                qrBillGraphic.DrawString(m_payment.Currency.ToString("F"),
                                         fontFieldLabel,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                ' In the custom format the spaces are literal group separators. When the high #
                ' positions have no digits, the literal spaces still appear, and Trim removes
                ' them. Example: 1234.5 yields "1 234.50", and 5 yields "5.00".
                qrBillGraphic.DrawString(m_payment.Amount.ToString("# ### ##0.00", System.Globalization.CultureInfo.InvariantCulture).Trim,
                                         fontFieldLabel,
                                         New SolidBrush(Color.Black),
                                         New PointF(rectangle.X + rectangle.Width + 1, rectangle.Y))

                paddingY = paddingY + rectangle.Height

                paddingY = paddingY + fontFieldLabelHeight
            Else
                ' The blank amount box is drawn at x 27 mm on the same row as the captions, before
                ' the cursor moves down past them.
                qrBillGraphic.DrawImage(My.Resources.Field_Amount_Receipt, 27.0F, paddingY)

                paddingY = paddingY + rectangle.Height

                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(4), fontTitle).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(4), fontTitle).Height)

                qrBillGraphic.DrawString(m_payment.Currency.ToString("F"),
                                         fontFieldLabel,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                paddingY = paddingY + fontFieldLabelHeight
            End If



            ' The acceptance-point caption is right-aligned: its rectangle starts one
            ' caption-width to the left of 57 mm, so its right edge lands on 57 mm.
            paddingX = 57

            ' 85.6 mm is the lowest start of the acceptance point unless the receipt content above
            ' already reaches further down.
            If paddingY < 85.6 Then paddingY = 85.6

            rectangle = New RectangleF(paddingX - qrBillGraphic.MeasureString(m_translations(m_language)(7), fontTitle).Width,
                                       paddingY,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(7), fontTitle).Width,
                                       qrBillGraphic.MeasureString("Annahmestelle", fontTitle).Height)

            qrBillGraphic.DrawString(m_translations(m_language)(7),
                                     fontTitle,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            'Payment:Header
            paddingX = 67
            ' The payment column resets the cursor to the top, and the same 8.6 mm baseline as the
            ' receipt title gives both titles the same height.
            paddingY = 8.6

            qrBillGraphic.DrawString(m_translations(m_language)(0),
                                     fontInformationHeaderText,
                                     New SolidBrush(Color.Black),
                                     New PointF(paddingX, paddingY))

            'Payment:QR-Code
            paddingY = 20.6

            ' The bitmap from GetQRCode is 544 px at 300 dpi, so DrawImage places it about 46.06
            ' mm square, from 20.6 down to about 66.7 mm. The amount below starts 5 mm later at
            ' 71.6. Errors from building the code end in this method's catch.
            Using qrCodeImage As Bitmap = Me.GetQRCode(GetQRCodeContent)
                qrBillGraphic.DrawImage(qrCodeImage, paddingX, paddingY)
            End Using

            'Payment:Amount
            paddingY = 71.6

            ' The payment amount row uses the 8 pt bold caption font, larger than the 6 pt
            ' captions on the receipt. Otherwise its layout follows the receipt's amount row.
            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(4), fontHeaderText).Width,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(4), fontHeaderText).Height)

            qrBillGraphic.DrawString(m_translations(m_language)(4),
                                     fontHeaderText,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            qrBillGraphic.DrawString(m_translations(m_language)(5),
                                     fontHeaderText,
                                     New SolidBrush(Color.Black),
                                     New PointF(rectangle.X + rectangle.Width + 1, rectangle.Y - 0.05))

            paddingY = paddingY + rectangle.Height

            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(4), fontHeaderText).Width,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(4), fontHeaderText).Height)

            ' The currency code is drawn in the 10 pt value font inside a rectangle sized for the
            ' caption above it, so it wraps only if the code is wider than that caption.
            qrBillGraphic.DrawString(m_payment.Currency.ToString("F"),
                                     fontInformationText,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            ' 77.2 mm is used only for the blank amount box. A real amount is placed relative to
            ' the currency rectangle instead, 1 mm past its right edge.
            paddingX = 77.2
            If Not m_payment.Amount = 0.0 Then
                qrBillGraphic.DrawString(m_payment.Amount.ToString("# ### ##0.00", System.Globalization.CultureInfo.InvariantCulture).Trim,
                                         fontInformationText,
                                         New SolidBrush(Color.Black),
                                         New PointF(rectangle.X + rectangle.Width + 1, paddingY))
            Else
                qrBillGraphic.DrawImage(My.Resources.Field_Amount_Payment, paddingX, paddingY)
            End If

            'Payment Alternative Schemes
            paddingY = paddingY + rectangle.Height

            ' The cursor moves down by the row height and an 11 pt gap. The 93.6 mm floor then
            ' keeps the alternative schemes below the amount area.
            paddingY = paddingY + fontInformationTextHeight

            paddingX = 67
            If paddingY < 93.6 Then paddingY = 93.6


            ' Exactly two scheme slots, 0 and 1, are read. Empty slots draw nothing and do not
            ' advance the cursor, so a filled slot 1 moves up when slot 0 is empty.
            For iAlternativeScheme As Integer = 0 To 1

                If Not String.IsNullOrEmpty(m_alternativeSchemes(iAlternativeScheme)) Then
                    informationHeader = String.Empty
                    informationText = String.Empty
                    ' The text before the first colon becomes a bold header, and the remaining
                    ' parts are joined back together as the regular text. Example: "AB:xyz" gives
                    ' header "AB" and text "xyz". A value without a colon is drawn entirely as
                    ' regular text.
                    informations = m_alternativeSchemes(iAlternativeScheme).Split(":"c)

                    If informations.Length > 1 Then
                        informationHeader = informations(0)
                        For iInformation As Integer = 1 To informations.Length - 1
                            informationText = informationText & informations(iInformation)
                        Next
                    Else
                        informationText = informations(0)
                    End If

                    If Not String.IsNullOrEmpty(informationHeader) Then
                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   qrBillGraphic.MeasureString(informationHeader, fontSubInformationHeaderText).Width,
                                                   qrBillGraphic.MeasureString(informationHeader, fontSubInformationHeaderText).Height)

                        qrBillGraphic.DrawString(informationHeader,
                                                 fontSubInformationHeaderText,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        ' The text starts exactly where the measured header ends, with no gap, and
                        ' 0.05 mm higher to line up the two font weights.
                        qrBillGraphic.DrawString(informationText,
                                                 fontSubInformationText,
                                                 New SolidBrush(Color.Black),
                                                 New PointF(rectangle.X + rectangle.Width, rectangle.Y - 0.05))
                    Else
                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   qrBillGraphic.MeasureString(informationText, fontSubInformationText).Width,
                                                   qrBillGraphic.MeasureString(informationText, fontSubInformationText).Height)

                        qrBillGraphic.DrawString(informationText,
                                                 fontSubInformationText,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                    End If

                    ' Each scheme line takes the height of its own rectangle, which is the
                    ' header's height when a header exists.
                    paddingY = paddingY + rectangle.Height
                End If

            Next


            'Payment: Title Account / Payable to
            paddingX = 118
            paddingY = 8.6
            ' The right-hand payment column starts at x 118 mm from the top again. Its wrap width
            ' of 87 mm minus the offset bounds every value line below.
            width = 87 - m_printerOffset

            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(1), fontHeaderText).Width,
                                       qrBillGraphic.MeasureString(m_translations(m_language)(1), fontHeaderText).Height)

            qrBillGraphic.DrawString(m_translations(m_language)(1),
                                     fontHeaderText,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            paddingY = paddingY + rectangle.Height

            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       width,
                                       qrBillGraphic.MeasureString(m_creditor.Account, fontInformationText, width).Height)

            qrBillGraphic.DrawString(m_creditor.Account,
                                     fontInformationText,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            paddingY = paddingY + rectangle.Height

            rectangle = New RectangleF(paddingX,
                                       paddingY,
                                       width,
                                       qrBillGraphic.MeasureString(m_creditor.Name, fontInformationText, width).Height)

            qrBillGraphic.DrawString(m_creditor.Name,
                                     fontInformationText,
                                     New SolidBrush(Color.Black),
                                     rectangle)

            paddingY = paddingY + rectangle.Height

            Select Case m_creditor.AddressType
                Case Contact.ContactAddressType.S
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor.Street & " " & m_creditor.HouseNumber, fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_creditor.Street & " " & m_creditor.HouseNumber,
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor.PostalCode & " " & m_creditor.City, fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_creditor.PostalCode & " " & m_creditor.City,
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

                Case Contact.ContactAddressType.K
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor(0), fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_creditor(0),
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_creditor(1), fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_creditor(1),
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height

            End Select

            If Not Creditor.Country = "CH" Then
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           width,
                                           qrBillGraphic.MeasureString(m_creditor.Country, fontInformationText, width).Height)

                qrBillGraphic.DrawString(m_creditor.Country,
                                         fontInformationText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height
            End If

            ' The payment column repeats the receipt's block order and tests with the larger
            ' fonts. Its gap is 11 pt instead of 9 pt.
            paddingY = paddingY + fontInformationTextHeight

            'Payment:Reference
            If Not String.IsNullOrEmpty(m_reference.Number) Then

                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(2), fontHeaderText).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(2), fontHeaderText).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(2),
                                         fontHeaderText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           width,
                                           qrBillGraphic.MeasureString(m_reference.Number, fontInformationText, width).Height)

                qrBillGraphic.DrawString(m_reference.Number,
                                         fontInformationText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                paddingY = paddingY + fontInformationTextHeight

            End If

            'Payment: Unstructured message and Bill information
            If Not String.IsNullOrEmpty(m_additionalInformation.UnstructuredMessage) Or
                    Not String.IsNullOrEmpty(m_additionalInformation.BillInformation) Then
                ' Additional information appears here only, not on the receipt. The caption is
                ' drawn if either the message or the bill information is non-empty, and each of
                ' the two is drawn only when it has text.
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(3), fontHeaderText).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(3), fontHeaderText).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(3),
                                         fontHeaderText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                If Not String.IsNullOrEmpty(m_additionalInformation.UnstructuredMessage) Then
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_additionalInformation.UnstructuredMessage, fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_additionalInformation.UnstructuredMessage,
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height
                End If

                If Not String.IsNullOrEmpty(m_additionalInformation.BillInformation) Then
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_additionalInformation.BillInformation, fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_additionalInformation.BillInformation,
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height
                End If

                paddingY = paddingY + fontInformationTextHeight

            End If

            'Payment: Payable by
            If Not String.IsNullOrEmpty(m_debtor.City) Or
                    Not String.IsNullOrEmpty(m_debtor.Country) Or
                    Not String.IsNullOrEmpty(m_debtor.HouseNumber) Or
                    Not String.IsNullOrEmpty(m_debtor.Name) Or
                    Not String.IsNullOrEmpty(m_debtor.PostalCode) Or
                    Not String.IsNullOrEmpty(m_debtor.Street) Then
                ' This repeats the receipt's any-of-six-fields debtor test, so both columns make
                ' the same choice. The block is the last one in the column, so it has no trailing
                ' gap.
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(9), fontHeaderText).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(9), fontHeaderText).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(9),
                                         fontHeaderText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           width,
                                           qrBillGraphic.MeasureString(m_debtor.Name, fontInformationText, width).Height)

                qrBillGraphic.DrawString(m_debtor.Name,
                                         fontInformationText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                Select Case m_debtor.AddressType
                    Case Contact.ContactAddressType.S
                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor.Street & " " & m_debtor.HouseNumber, fontInformationText, width).Height)

                        qrBillGraphic.DrawString(m_debtor.Street & " " & m_debtor.HouseNumber,
                                                 fontInformationText,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor.PostalCode & " " & m_debtor.City, fontInformationText, width).Height)

                        qrBillGraphic.DrawString(m_debtor.PostalCode & " " & m_debtor.City,
                                                 fontInformationText,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                    Case Contact.ContactAddressType.K
                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor(0), fontInformationText, width).Height)

                        qrBillGraphic.DrawString(m_debtor(0),
                                                 fontInformationText,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                        rectangle = New RectangleF(paddingX,
                                                   paddingY,
                                                   width,
                                                   qrBillGraphic.MeasureString(m_debtor(1), fontInformationText, width).Height)

                        qrBillGraphic.DrawString(m_debtor(1),
                                                 fontInformationText,
                                                 New SolidBrush(Color.Black),
                                                 rectangle)

                        paddingY = paddingY + rectangle.Height

                End Select

                If Not Debtor.Country = "CH" Then
                    rectangle = New RectangleF(paddingX,
                                               paddingY,
                                               width,
                                               qrBillGraphic.MeasureString(m_debtor.Country, fontInformationText, width).Height)

                    qrBillGraphic.DrawString(m_debtor.Country,
                                             fontInformationText,
                                             New SolidBrush(Color.Black),
                                             rectangle)

                    paddingY = paddingY + rectangle.Height
                End If

            Else
                rectangle = New RectangleF(paddingX,
                                           paddingY,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(10), fontHeaderText).Width,
                                           qrBillGraphic.MeasureString(m_translations(m_language)(10), fontHeaderText).Height)

                qrBillGraphic.DrawString(m_translations(m_language)(10),
                                         fontHeaderText,
                                         New SolidBrush(Color.Black),
                                         rectangle)

                paddingY = paddingY + rectangle.Height

                ' The blank debtor box sits at a fixed 118.3 mm, just right of the column's 118 mm
                ' text edge.
                qrBillGraphic.DrawImage(My.Resources.Field_Debtor_Payment, 118.3F, paddingY)

            End If

            'Scissors
            If m_scissorsSymbol Then
                ' The top scissors at 0.9 mm lie in the strip above the horizontal line. The
                ' second image at (59.3, 9.8) sits beside the vertical divider near 62 mm.
                paddingX = 67.6
                paddingY = 0.9

                qrBillGraphic.DrawImage(My.Resources.Scissor_Top, paddingX, paddingY)

                paddingX = 59.3
                paddingY = 9.8

                qrBillGraphic.DrawImage(My.Resources.Scissor_Middle, paddingX, paddingY)

            End If

            ' When CheckLicense returns False, the large red mark is drawn over the QR-code area.
            ' GetQRCode has already put a smaller mark on the code itself, so an unlicensed bill
            ' shows both.
            If Not CheckLicense() Then
                paddingX = 68.7
                paddingY = 43.9

                qrBillGraphic.DrawString("Demo", fontSubHeaderText, New SolidBrush(Color.Red), New PointF(paddingX, paddingY))
            End If

            If cropImage Then

                cropRectangle = New Rectangle(62, 108, 2356, 1064)

                If BoundaryLines Then
                    cropRectangle.Y = 43
                    cropRectangle.Height = 1129
                End If

                If ScissorsSymbol Then
                    cropRectangle.Y = 11
                    cropRectangle.Height = 1161
                End If

                If SeparationInstruction Then
                    cropRectangle.Y = 6
                    cropRectangle.Height = 1166
                End If

                ' The reference to the full bitmap is kept because qrBill is reassigned to the
                ' clone on the next line. Without it the full image could no longer be disposed.
                uncroppedQrBill = qrBill
                qrBill = qrBill.Clone(cropRectangle, Drawing.Imaging.PixelFormat.Undefined)
                ' The full slip is released after the Graphics that draws on it.
                qrBillGraphic.Dispose()
                uncroppedQrBill.Dispose()

            End If

        Catch ex As Exception
            ' Any failure is shown as two message boxes and not passed on. The method still
            ' returns whatever bitmap exists: Nothing if the failure came before the canvas was
            ' created, otherwise a partly drawn slip.
            MsgBox(ex.Message)
            MsgBox(ex.StackTrace)
        End Try

        ' The caller owns the returned bitmap.
        Return qrBill

    End Function

    ''' <summary>
    ''' Returns a 544 × 544 px bitmap at 300 dpi (≈ 46 mm square) with the Swiss cross in the
    ''' centre. Errors, such as content too long for a QR code, are passed on to the caller.
    ''' </summary>
    Public Function GetQRCode(ByVal qrCodeContent As String) As Bitmap

        Dim fontFamily As String = String.Empty

        Dim fontSubHeaderText As Font = Nothing
        Dim qrCodeGraphic As Graphics = Nothing
        Dim qrCodeGenerator As QRCodeGenerator = Nothing
        Dim qrCodeData As QRCodeData = Nothing
        Dim qrCode As QRCode = Nothing
        Dim swissQRBillQRCodeImage As Bitmap = Nothing
        Dim swissQRBillQRCodeBitmap As Bitmap = Nothing

        Try

            ' This is the fixed-size target. The QRCoder image below varies in size with the
            ' amount of content and is scaled into it.
            swissQRBillQRCodeBitmap = New Bitmap(544, 544)
            swissQRBillQRCodeBitmap.SetResolution(300, 300)

            qrCodeGenerator = New QRCodeGenerator
            ' ECC level M is used, and the last argument forces UTF-8 encoding of the payload, so
            ' accented characters in names and messages are encoded as UTF-8.
            qrCodeData = qrCodeGenerator.CreateQrCode(qrCodeContent, QRCodeGenerator.ECCLevel.M, True)
            qrCode = New QRCode(qrCodeData)
            ' The call uses 20 px per module, a centre icon covering 14 % of the code with a
            ' 1-module border, and quiet zones switched on.
            swissQRBillQRCodeImage = qrCode.GetGraphic(20, Color.Black, Color.White, My.Resources.SwissCross, 14, 1, True)

            swissQRBillQRCodeImage.SetResolution(300, 300)

            qrCodeGraphic = Graphics.FromImage(swissQRBillQRCodeBitmap)
            qrCodeGraphic.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            qrCodeGraphic.InterpolationMode = Drawing2D.InterpolationMode.High
            qrCodeGraphic.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            qrCodeGraphic.SmoothingMode = Drawing2D.SmoothingMode.None
            qrCodeGraphic.PixelOffsetMode = Drawing2D.PixelOffsetMode.None

            ' The source rectangle drops 80 px on each side, which is the 4-module quiet zone at
            ' 20 px per module, and scales the rest into 544 × 544. Example: a 73-module code
            ' renders at (73 + 8) × 20 = 1620 px; 1620 − 160 = 1460 px is scaled down to 544,
            ' about 7.45 px per module.
            qrCodeGraphic.DrawImage(swissQRBillQRCodeImage,
                                    New Rectangle(0, 0, 544, 544),
                                    New Rectangle(80, 80, swissQRBillQRCodeImage.PhysicalDimension.Width - 160, swissQRBillQRCodeImage.PhysicalDimension.Height - 160),
                                    GraphicsUnit.Pixel)

            fontFamily = Font.ToString("F")

            ' This 16 pt face serves only the demo mark on the code.
            fontSubHeaderText = New Font(fontFamily, 16, FontStyle.Bold, GraphicsUnit.Point)

            If Not CheckLicense() Then
                ' The mark's top-left corner is placed at the centre point (272, 272), so the text
                ' runs from the middle towards the lower right.
                qrCodeGraphic.DrawString("Demo", fontSubHeaderText, New SolidBrush(Color.Red), New PointF(CSng(swissQRBillQRCodeBitmap.Width / 2), CSng(swissQRBillQRCodeBitmap.Height / 2)))
            End If
            ' The intermediates are released here; only the 544 px bitmap leaves the method.
            swissQRBillQRCodeImage.Dispose()
            qrCode.Dispose()
            qrCodeGraphic.Dispose()
            fontSubHeaderText.Dispose()
        Catch ex As Exception
            Throw

        End Try

        ' The caller owns the returned bitmap. GetQRBill disposes it through its Using block after
        ' drawing.
        Return swissQRBillQRCodeBitmap

    End Function

    ''' <summary>
    ''' Builds the QR payload as CRLF-separated lines in a fixed order: a header of three lines, the
    ''' account, then the creditor, ultimate-creditor and debtor blocks of seven lines each. These
    ''' are followed by the amount and currency, the reference type and number, the message, "EPD",
    ''' the bill information, and up to two scheme lines. Without schemes that makes 32 lines.
    ''' </summary>
    Private Function GetQRCodeContent() As String

        Dim qrCodeContent As String = String.Empty

        Try
            ' These three lines are fixed: the payload tag "SPC", the version "0200" and the
            ' coding "1".
            qrCodeContent = "SPC" & vbNewLine
            qrCodeContent = qrCodeContent & "0200" & vbNewLine
            qrCodeContent = qrCodeContent & "1" & vbNewLine

            ' Spaces are removed from the account so a grouped form like "AB12 3456" is written as
            ' "AB123456".
            qrCodeContent = qrCodeContent & Replace(m_creditor.Account, " ", "") & vbNewLine

            ' If all six address fields are empty, the address-type line is written as an empty
            ' line. Otherwise it is "K" or "S", and any other AddressType writes no line at all.
            ' The six field lines are written in every case, so the block keeps its fixed line
            ' count.
            If String.IsNullOrEmpty(m_creditor.Name) AndAlso
                    String.IsNullOrEmpty(m_creditor.Street) AndAlso
                    String.IsNullOrEmpty(m_creditor.HouseNumber) AndAlso
                    String.IsNullOrEmpty(m_creditor.PostalCode) AndAlso
                    String.IsNullOrEmpty(m_creditor.City) AndAlso
                    String.IsNullOrEmpty(m_creditor.Country) Then
                qrCodeContent = qrCodeContent & vbNewLine
            Else
                Select Case m_creditor.AddressType
                    Case Contact.ContactAddressType.K
                        qrCodeContent = qrCodeContent & "K" & vbNewLine
                    Case Contact.ContactAddressType.S
                        qrCodeContent = qrCodeContent & "S" & vbNewLine
                End Select
            End If

            qrCodeContent = qrCodeContent & m_creditor.Name & vbNewLine
            qrCodeContent = qrCodeContent & m_creditor.Street & vbNewLine
            qrCodeContent = qrCodeContent & m_creditor.HouseNumber & vbNewLine
            qrCodeContent = qrCodeContent & m_creditor.PostalCode & vbNewLine
            qrCodeContent = qrCodeContent & m_creditor.City & vbNewLine
            qrCodeContent = qrCodeContent & m_creditor.Country & vbNewLine

            ' When SameAsCreditor is True, the creditor's type and six fields are written again
            ' and the UltimateCreditor fields are not read at all.
            If m_ultimateCreditor.SameAsCreditor Then
                If String.IsNullOrEmpty(m_creditor.Name) AndAlso
                        String.IsNullOrEmpty(m_creditor.Street) AndAlso
                        String.IsNullOrEmpty(m_creditor.HouseNumber) AndAlso
                        String.IsNullOrEmpty(m_creditor.PostalCode) AndAlso
                        String.IsNullOrEmpty(m_creditor.City) AndAlso
                        String.IsNullOrEmpty(m_creditor.Country) Then
                    qrCodeContent = qrCodeContent & vbNewLine
                Else
                    Select Case m_creditor.AddressType
                        Case Contact.ContactAddressType.K
                            qrCodeContent = qrCodeContent & "K" & vbNewLine
                        Case Contact.ContactAddressType.S
                            qrCodeContent = qrCodeContent & "S" & vbNewLine
                    End Select
                End If

                qrCodeContent = qrCodeContent & m_creditor.Name & vbNewLine
                qrCodeContent = qrCodeContent & m_creditor.Street & vbNewLine
                qrCodeContent = qrCodeContent & m_creditor.HouseNumber & vbNewLine
                qrCodeContent = qrCodeContent & m_creditor.PostalCode & vbNewLine
                qrCodeContent = qrCodeContent & m_creditor.City & vbNewLine
                qrCodeContent = qrCodeContent & m_creditor.Country & vbNewLine
            Else
                If String.IsNullOrEmpty(m_ultimateCreditor.Name) AndAlso
                        String.IsNullOrEmpty(m_ultimateCreditor.Street) AndAlso
                        String.IsNullOrEmpty(m_ultimateCreditor.HouseNumber) AndAlso
                        String.IsNullOrEmpty(m_ultimateCreditor.PostalCode) AndAlso
                        String.IsNullOrEmpty(m_ultimateCreditor.City) AndAlso
                        String.IsNullOrEmpty(m_ultimateCreditor.Country) Then
                    qrCodeContent = qrCodeContent & vbNewLine
                Else
                    Select Case m_ultimateCreditor.AddressType
                        Case Contact.ContactAddressType.K
                            qrCodeContent = qrCodeContent & "K" & vbNewLine
                        Case Contact.ContactAddressType.S
                            qrCodeContent = qrCodeContent & "S" & vbNewLine
                    End Select
                End If

                qrCodeContent = qrCodeContent & m_ultimateCreditor.Name & vbNewLine
                qrCodeContent = qrCodeContent & m_ultimateCreditor.Street & vbNewLine
                qrCodeContent = qrCodeContent & m_ultimateCreditor.HouseNumber & vbNewLine
                qrCodeContent = qrCodeContent & m_ultimateCreditor.PostalCode & vbNewLine
                qrCodeContent = qrCodeContent & m_ultimateCreditor.City & vbNewLine
                qrCodeContent = qrCodeContent & m_ultimateCreditor.Country & vbNewLine
            End If

            ' An amount of exactly 0.0 writes an empty line, matching the blank box drawn on the
            ' slip.
            If m_payment.Amount = 0.0 Then
                qrCodeContent = qrCodeContent & vbNewLine
            Else
                ' The "0.00" format with the invariant culture gives a dot decimal and no group
                ' separators. Example: 1234.5 gives "1234.50", unlike the spaced form drawn on the
                ' slip.
                qrCodeContent = qrCodeContent & m_payment.Amount.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & vbNewLine

            End If
            ' The currency and the reference type below are written as their enum member names.
            qrCodeContent = qrCodeContent & m_payment.Currency.ToString("F") & vbNewLine

            ' The debtor block follows the same empty-address and type-letter rules as the
            ' creditor block.
            If String.IsNullOrEmpty(m_debtor.Name) AndAlso
                    String.IsNullOrEmpty(m_debtor.Street) AndAlso
                    String.IsNullOrEmpty(m_debtor.HouseNumber) AndAlso
                    String.IsNullOrEmpty(m_debtor.PostalCode) AndAlso
                    String.IsNullOrEmpty(m_debtor.City) AndAlso
                    String.IsNullOrEmpty(m_debtor.Country) Then
                qrCodeContent = qrCodeContent & vbNewLine
            Else
                Select Case m_debtor.AddressType
                    Case Contact.ContactAddressType.K
                        qrCodeContent = qrCodeContent & "K" & vbNewLine
                    Case Contact.ContactAddressType.S
                        qrCodeContent = qrCodeContent & "S" & vbNewLine
                End Select
            End If

            qrCodeContent = qrCodeContent & m_debtor.Name & vbNewLine
            qrCodeContent = qrCodeContent & m_debtor.Street & vbNewLine
            qrCodeContent = qrCodeContent & m_debtor.HouseNumber & vbNewLine
            qrCodeContent = qrCodeContent & m_debtor.PostalCode & vbNewLine
            qrCodeContent = qrCodeContent & m_debtor.City & vbNewLine
            qrCodeContent = qrCodeContent & m_debtor.Country & vbNewLine

            qrCodeContent = qrCodeContent & m_reference.Type.ToString("F") & vbNewLine
            ' Spaces are stripped from the reference number just as from the account. The slip
            ' prints the number as entered.
            qrCodeContent = qrCodeContent & Replace(m_reference.Number, " ", "") & vbNewLine

            qrCodeContent = qrCodeContent & m_additionalInformation.UnstructuredMessage & vbNewLine
            ' "EPD" is written after the unstructured message and before the bill information.
            ' Both neighbouring lines are always present, even when empty.
            qrCodeContent = qrCodeContent & "EPD" & vbNewLine
            qrCodeContent = qrCodeContent & m_additionalInformation.BillInformation & vbNewLine

            ' Each non-empty scheme starts on a new line. Since the bill-information line already
            ' ends with CRLF, the first scheme needs no extra break, while a second scheme gets
            ' one because the first was appended without a trailing newline.
            For iAlternativeScheme As Integer = 0 To 1
                If Not String.IsNullOrEmpty(m_alternativeSchemes(iAlternativeScheme)) Then
                    If Not qrCodeContent.EndsWith(vbNewLine) Then
                        qrCodeContent = qrCodeContent & vbNewLine
                    End If
                    qrCodeContent = qrCodeContent & m_alternativeSchemes(iAlternativeScheme)
                End If
            Next

            ' Only one trailing CRLF (two characters) is removed. Example: with empty bill
            ' information and no schemes the text ends "EPD" CRLF CRLF, and the result keeps "EPD"
            ' CRLF, leaving an empty last line.
            If qrCodeContent.EndsWith(vbNewLine) Then
                qrCodeContent = qrCodeContent.Substring(0, qrCodeContent.Length - 2)
            End If

        Catch ex As Exception

        End Try

        ' Any exception while building is ignored, and the text assembled up to that point is
        ' returned.
        Return qrCodeContent

    End Function

    ''' <summary>
    ''' Creates the target folder first, then saves GetQRBill's result. Every failure is passed on
    ''' to the caller, and in that case no file is written.
    ''' </summary>
    Public Sub SaveQRBill(ByVal fileName As String, Optional ByVal cropImage As Boolean = False)

        Try
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fileName))
            ' Save(String) picks the encoder from the image, not from the file extension. An
            ' in-memory bitmap like this one is written as PNG.
            Me.GetQRBill(cropImage).Save(fileName)
        Catch ex As Exception
            Throw

        End Try


    End Sub

    ''' <summary>
    ''' If no content is given, the QR content is built from the current fields. Failures are
    ''' passed on like in SaveQRBill.
    ''' </summary>
    Public Sub SaveQRCode(ByVal fileName As String, Optional ByVal qrCodeContent As String = "")

        Try
            ' An empty argument cannot be encoded as-is. It is replaced by the payload built from
            ' the current fields, the same one GetQRBill uses.
            If String.IsNullOrEmpty(qrCodeContent) Then
                qrCodeContent = GetQRCodeContent()
            End If
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fileName))
            ' As in SaveQRBill, the image is written as PNG whatever the extension.
            Me.GetQRCode(qrCodeContent).Save(fileName)
        Catch ex As Exception
            Throw

        End Try


    End Sub

    ''' <summary>
    ''' Reports whether the license name and key decode to the expected program. Both GetQRBill and
    ''' GetQRCode call it, so one bill decodes the key twice.
    ''' </summary>
    Private Function CheckLicense() As Boolean

        Dim decoder As New ProductKeyDecoder
        Dim productKeyInformations As ProductKeyInformations = Nothing

        Try

            ' A Nothing result counts as unlicensed. Any exception thrown by Decode is caught
            ' below, and the method returns False.
            productKeyInformations = decoder.Decode(m_license.Name, m_license.Key)

            If productKeyInformations Is Nothing Then
                Return False

            Else
                ' Only an exact, case-sensitive match of the decoded program name with this fixed
                ' string returns True. Any other name falls through to False.
                If productKeyInformations.ProgName = "QRBill-Generator Library 2.7" Then
                    Return True

                End If
            End If

        Catch ex As Exception

        End Try

        Return False

    End Function


#End Region

End Class
