Public Class AlternativeSchemes
    Private m_alternativeSchemes() As String = {"", ""}

    ''' <summary>
    ''' The two alternative scheme slots, 0 and 1. An empty slot is left out of the slip and the
    ''' QR content.
    ''' </summary>
    Default Public Property Item(index As Integer) As String
        Get
            Return m_alternativeSchemes(index)
        End Get
        Set(value As String)
            m_alternativeSchemes(index) = value
        End Set
    End Property
End Class
