' Holds a reference number whose spacing depends on its type. Setting Number regroups it by the
' current type, and setting Type passes the stored number back through that setter.
Imports System.Text.RegularExpressions

Public Class Reference
    Private m_number As String
    Private m_type As ReferenceType
    Public Property Number As String
        Get
            Return m_number
        End Get
        Set(value As String)
            m_number = String.Empty
            ' Formatting follows the current Type, and a later change of Type formats it again.
            Select Case Me.Type
                Case ReferenceType.QRR
                    value = value.Replace(" ", "")
                    ' Walks back from the end in steps of five, so "123456789012" becomes "12
                    ' 34567 89012", with the leftmost group shorter.
                    Dim pos As Integer = value.Length
                    Do While pos >= 1
                        If pos - 4 < 1 Then
                            m_number = Mid(value, 1, pos) & " " & m_number
                        Else
                            m_number = Mid(value, pos - 4, 5) & " " & m_number
                        End If
                        pos -= 5
                    Loop
                    m_number = m_number.Trim()
                Case ReferenceType.SCOR
                    ' Groups of four from the left, so "ABCDEF" becomes "ABCD EF".
                    m_number = Regex.Replace(value.Replace(" ", ""), ".{4}", "$0 ").Trim
                Case ReferenceType.NON
                    m_number = value
            End Select
        End Set
    End Property

    Public Property Type As ReferenceType
        Get
            Return m_type
        End Get
        Set(value As ReferenceType)
            m_type = value
            ' QRR and SCOR strip the spaces added earlier, but NON keeps them.
            Me.Number = m_number
        End Set
    End Property


    Public Enum ReferenceType
        QRR = 0
        SCOR = 1
        NON = 2
    End Enum

    Public Sub New()
        m_number = String.Empty
        m_type = ReferenceType.QRR
    End Sub
End Class
