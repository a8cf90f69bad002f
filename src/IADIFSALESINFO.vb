''' <summary>
''' Carries only a partner and an order reference, each passed through EncodeStringToWeb on
''' assignment, so the getters return the encoded text.
''' </summary>
Public Class IADIFSALESINFO

    Private m_PARTNER As String
    Private m_ORDERNO As String

    Public Property PARTNER() As String
        Get
            Return m_PARTNER
        End Get
        Set(ByVal Value As String)
            m_PARTNER = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property ORDERNO() As String
        Get
            Return m_ORDERNO
        End Get
        Set(ByVal Value As String)
            m_ORDERNO = EncodeStringToWeb(Value)
        End Set
    End Property

End Class
