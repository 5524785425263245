' Five COM-visible classes expose parts of one SolbeVo.QRBillGenerator to COM clients: payment
' amount and currency, debtor, ultimate creditor, reference and license data. None of them holds
' data of its own. Each stores the generator passed to its constructor, and its properties read
' from and write to the matching member of that generator. Wrappers built on the same generator
' therefore see each other's changes at once. The generator and its member must exist before a
' property is used, or the access throws a NullReferenceException.
#Region "Nested Class Payment"
''' <summary>
''' The ComClass attribute builds the class, interface and events identities from the three
''' constants below. Changing any of them gives the class a new COM identity, which clients
''' registered against the old one will not find.
''' </summary>
<ComClass(Payment.ClassId, Payment.InterfaceId, Payment.EventsId)>
Public Class Payment

    ''' <summary>
    ''' COM clients see these as integers in declaration order, CHF = 0 and EUR = 1. Reordering or
    ''' inserting members would change what existing callers' values mean.
    ''' </summary>
    Public Enum PaymentCurrency
        CHF
        EUR
    End Enum
    ''' <summary>
    ''' This field is the class's only state. It is shared with anyone else holding the same
    ''' generator, so writes made here are visible through that generator and its other wrappers.
    ''' </summary>
    Private m_qrBillGenerator As SolbeVo.QRBillGenerator
    ''' <summary>
    ''' ByRef would let this method reassign the caller's variable, but it only stores what it
    ''' receives. There is no null check, so a missing generator shows up only when a property is
    ''' first used.
    ''' </summary>
    Public Sub New(ByRef qrBillGenerator As SolbeVo.QRBillGenerator)
        m_qrBillGenerator = qrBillGenerator
    End Sub
#Region "COM GUIDs"
    ''' <summary>
    ''' These  GUIDs provide the COM identity for this class
    ''' and its COM interfaces.
    ''' </summary>
    Public Const ClassId As String = "1A8AD8EA-90B2-4538-AE6E-FD1814CD3CBC"
    Public Const InterfaceId As String = "3AB3D6E5-0626-4480-A70C-107D5445E665"
    Public Const EventsId As String = "282704C4-F23B-44FE-A0CB-269423876558"
#End Region
    ''' <summary>
    ''' Reads and writes go straight to the generator's payment with no rounding or range check
    ''' here. For example, setting 12.5 stores 12.5 unchanged.
    ''' </summary>
    Public Property Amount As Double
        Get
            Return m_qrBillGenerator.Payment.Amount
        End Get
        Set
            m_qrBillGenerator.Payment.Amount = Value
        End Set
    End Property
    Public Property Currency As PaymentCurrency
        Get
            Return m_qrBillGenerator.Payment.Currency
        End Get
        Set
            m_qrBillGenerator.Payment.Currency = Value
        End Set
    End Property
End Class
#End Region
#Region "Nested Class Debtor"
<ComClass(Debtor.ClassId, Debtor.InterfaceId, Debtor.EventsId)>
Public Class Debtor

    ''' <summary>
    ''' COM clients pass these as S = 0 and K = 1, so the member order must stay as it is.
    ''' </summary>
    Public Enum DebtorAddressType
        S
        K
    End Enum

    Private m_qrBillGenerator As SolbeVo.QRBillGenerator
    Public Sub New(ByRef qrBillGenerator As SolbeVo.QRBillGenerator)
        m_qrBillGenerator = qrBillGenerator
    End Sub
#Region "COM GUIDs"
    ''' <summary>
    ''' These  GUIDs provide the COM identity for this class
    ''' and its COM interfaces.
    ''' </summary>
    Public Const ClassId As String = "355F2A14-0FAB-4312-AFA9-F080318114E4"
    Public Const InterfaceId As String = "E2015015-AF7F-4FB7-BDC9-4C93CD3475EE"
    Public Const EventsId As String = "9434B985-A5A6-478E-A092-C790B87CC9BC"
#End Region
    ''' <summary>
    ''' This indexed view covers two of the debtor's fields: index 0 maps to Street and index 1 to
    ''' HouseNumber, the same storage as the named properties below. Setting AddressLine(1) = "12"
    ''' and then reading HouseNumber returns "12".
    ''' </summary>
    Public Property AddressLine(index As Integer) As String
        Get
            Select Case index
                Case 0
                    Return m_qrBillGenerator.Debtor.Street
                Case 1
                    Return m_qrBillGenerator.Debtor.HouseNumber
            End Select
            ' Any other index, including negative ones, falls through to this line and yields an
            ' empty string rather than an error.
            Return String.Empty
        End Get
        Set
            ' An out-of-range index matches no case, so the assignment is quietly ignored and
            ' nothing on the debtor changes.
            Select Case index
                Case 0
                    m_qrBillGenerator.Debtor.Street = Value
                Case 1
                    m_qrBillGenerator.Debtor.HouseNumber = Value
            End Select
        End Set
    End Property
    Public Property AddressType As DebtorAddressType
        Get
            Return m_qrBillGenerator.Debtor.AddressType
        End Get
        Set
            m_qrBillGenerator.Debtor.AddressType = Value
        End Set
    End Property
    Public Property City As String
        Get
            Return m_qrBillGenerator.Debtor.City
        End Get
        Set
            m_qrBillGenerator.Debtor.City = Value
        End Set
    End Property
    Public Property Country As String
        Get
            Return m_qrBillGenerator.Debtor.Country
        End Get
        Set
            m_qrBillGenerator.Debtor.Country = Value
        End Set
    End Property
    ''' <summary>
    ''' This property shares storage with AddressLine(1), so a write through either one is seen by
    ''' both.
    ''' </summary>
    Public Property HouseNumber As String
        Get
            Return m_qrBillGenerator.Debtor.HouseNumber
        End Get
        Set
            m_qrBillGenerator.Debtor.HouseNumber = Value
        End Set
    End Property
    Public Property Name As String
        Get
            Return m_qrBillGenerator.Debtor.Name
        End Get
        Set
            m_qrBillGenerator.Debtor.Name = Value
        End Set
    End Property
    Public Property PostalCode As String
        Get
            Return m_qrBillGenerator.Debtor.PostalCode
        End Get
        Set
            m_qrBillGenerator.Debtor.PostalCode = Value
        End Set
    End Property
    ''' <summary>
    ''' This property shares storage with AddressLine(0).
    ''' </summary>
    Public Property Street As String
        Get
            Return m_qrBillGenerator.Debtor.Street
        End Get
        Set
            m_qrBillGenerator.Debtor.Street = Value
        End Set
    End Property
End Class
#End Region
#Region "Nested Class UltimateCreditor"
<ComClass(UltimateCreditor.ClassId, UltimateCreditor.InterfaceId, UltimateCreditor.EventsId)>
Public Class UltimateCreditor

    ''' <summary>
    ''' The same ordering rule applies as for the debtor's enum: COM sees S = 0 and K = 1.
    ''' </summary>
    Public Enum UltimateCreditorAddressType
        S
        K
    End Enum

    Private m_qrBillGenerator As SolbeVo.QRBillGenerator
    Public Sub New(ByRef qrBillGenerator As SolbeVo.QRBillGenerator)
        m_qrBillGenerator = qrBillGenerator
    End Sub
#Region "COM GUIDs"
    ''' <summary>
    ''' These  GUIDs provide the COM identity for this class
    ''' and its COM interfaces.
    ''' </summary>
    Public Const ClassId As String = "7D07C9F0-6CAE-4FBB-988C-33294C972A34"
    Public Const InterfaceId As String = "EA9F53A1-7EAC-4A1B-8DF9-615986DD9315"
    Public Const EventsId As String = "5198FBB3-D4A3-4B89-A4FF-E19A105BB74E"
#End Region
    ''' <summary>
    ''' This mirrors the debtor's indexer for the ultimate creditor: index 0 reads or writes Street
    ''' and index 1 HouseNumber, aliasing the named properties below.
    ''' </summary>
    Public Property AddressLine(index As Integer) As String
        Get
            Select Case index
                Case 0
                    Return m_qrBillGenerator.UltimateCreditor.Street
                Case 1
                    Return m_qrBillGenerator.UltimateCreditor.HouseNumber
            End Select
            ' An index of 2 or higher, or below 0, returns an empty string.
            Return String.Empty
        End Get
        Set
            ' An unmatched index leaves the ultimate creditor untouched.
            Select Case index
                Case 0
                    m_qrBillGenerator.UltimateCreditor.Street = Value
                Case 1
                    m_qrBillGenerator.UltimateCreditor.HouseNumber = Value
            End Select
        End Set
    End Property
    Public Property AddressType As UltimateCreditorAddressType
        Get
            Return m_qrBillGenerator.UltimateCreditor.AddressType
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.AddressType = Value
        End Set
    End Property
    Public Property City As String
        Get
            Return m_qrBillGenerator.UltimateCreditor.City
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.City = Value
        End Set
    End Property
    Public Property Country As String
        Get
            Return m_qrBillGenerator.UltimateCreditor.Country
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.Country = Value
        End Set
    End Property
    Public Property HouseNumber As String
        Get
            Return m_qrBillGenerator.UltimateCreditor.HouseNumber
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.HouseNumber = Value
        End Set
    End Property
    Public Property Name As String
        Get
            Return m_qrBillGenerator.UltimateCreditor.Name
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.Name = Value
        End Set
    End Property
    Public Property PostalCode As String
        Get
            Return m_qrBillGenerator.UltimateCreditor.PostalCode
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.PostalCode = Value
        End Set
    End Property
    ''' <summary>
    ''' The flag is only stored on the generator's ultimate creditor. This class does not itself
    ''' copy, clear or check any other field when the flag changes.
    ''' </summary>
    Public Property SameAsCreditor As Boolean
        Get
            Return m_qrBillGenerator.UltimateCreditor.SameAsCreditor
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.SameAsCreditor = Value
        End Set
    End Property
    ''' <summary>
    ''' This property shares storage with AddressLine(0), just as HouseNumber shares it with
    ''' AddressLine(1).
    ''' </summary>
    Public Property Street As String
        Get
            Return m_qrBillGenerator.UltimateCreditor.Street
        End Get
        Set
            m_qrBillGenerator.UltimateCreditor.Street = Value
        End Set
    End Property
End Class
#End Region
#Region "Nested Class Reference"
<ComClass(Reference.ClassId, Reference.InterfaceId, Reference.EventsId)>
Public Class Reference

    ''' <summary>
    ''' COM clients pass these as QRR = 0, SCOR = 1 and NON = 2, so keep the order to keep those
    ''' integers meaningful.
    ''' </summary>
    Public Enum ReferenceType
        QRR
        SCOR
        NON
    End Enum

    Private m_qrBillGenerator As SolbeVo.QRBillGenerator
    Public Sub New(ByRef qrBillGenerator As SolbeVo.QRBillGenerator)
        m_qrBillGenerator = qrBillGenerator
    End Sub
#Region "COM GUIDs"
    ''' <summary>
    ''' These  GUIDs provide the COM identity for this class
    ''' and its COM interfaces.
    ''' </summary>
    Public Const ClassId As String = "0683938F-2B9B-4091-B49E-205B4F579ADF"
    Public Const InterfaceId As String = "AE16FEB6-1178-4D1F-897B-AD9B71C9EA55"
    Public Const EventsId As String = "6641FA8B-C8A1-495E-A068-063E95C7280C"
#End Region
    ''' <summary>
    ''' The number is forwarded as given, with no check here that it fits the chosen Type. The two
    ''' properties can be set in any order.
    ''' </summary>
    Public Property Number As String
        Get
            Return m_qrBillGenerator.Reference.Number
        End Get
        Set
            m_qrBillGenerator.Reference.Number = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the enum value is forwarded. Changing the type does not alter or clear a Number already
    ''' stored.
    ''' </summary>
    Public Property Type As ReferenceType
        Get
            Return m_qrBillGenerator.Reference.Type
        End Get
        Set
            m_qrBillGenerator.Reference.Type = Value
        End Set
    End Property
End Class
#End Region
#Region "Nested Class License"
''' <summary>
''' The structure is the same as the other wrappers, but it forwards to the generator's license data
''' and declares no enum.
''' </summary>
<ComClass(License.ClassId, License.InterfaceId, License.EventsId)>
Public Class License

    Private m_qrBillGenerator As SolbeVo.QRBillGenerator
    Public Sub New(ByRef qrBillGenerator As SolbeVo.QRBillGenerator)
        m_qrBillGenerator = qrBillGenerator
    End Sub
#Region "COM GUIDs"
    ''' <summary>
    ''' These  GUIDs provide the COM identity for this class
    ''' and its COM interfaces.
    ''' </summary>
    Public Const ClassId As String = "102832F2-4931-4F03-AAF9-3D553175727C"
    Public Const InterfaceId As String = "AE7FB082-3A1A-4C17-B5A8-40A66486049A"
    Public Const EventsId As String = "9D560077-4507-4CE1-9352-69B984CC6EAB"
#End Region
    ''' <summary>
    ''' The key is stored directly on the generator's license with no processing here. Reading it
    ''' returns whatever the generator currently holds, including values set by other code sharing
    ''' the generator.
    ''' </summary>
    Public Property Key As String
        Get
            Return m_qrBillGenerator.License.Key
        End Get
        Set
            m_qrBillGenerator.License.Key = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes here replace the license's name on the shared generator, the same object the key
    ''' above is written to.
    ''' </summary>
    Public Property Name As String
        Get
            Return m_qrBillGenerator.License.Name
        End Get
        Set
            m_qrBillGenerator.License.Name = Value
        End Set
    End Property
End Class
#End Region
