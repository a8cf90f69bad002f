''' <summary>
''' Holds three upload header values: partner, provider and upload reference. Each setter passes its
''' input through EncodeStringToWeb and keeps only the result, so a getter returns the encoded form
''' of the last value assigned, or Nothing if none was.
''' </summary>
Public Class Head
    Private m_PARTNER As String
    Public Property PARTNER() As String
        Get
            Return (m_PARTNER)
        End Get
        Set(ByVal Value As String)
            m_PARTNER = EncodeStringToWeb(Value)
        End Set
    End Property

    Private m_PROVIDER As String
    Public Property PROVIDER() As String
        Get
            Return (m_PROVIDER)
        End Get
        Set(ByVal Value As String)
            m_PROVIDER = EncodeStringToWeb(Value)
        End Set
    End Property

    Private m_UPLOAD_REFERENCE As String
    Public Property UPLOAD_REFERENCE() As String
        Get
            Return (m_UPLOAD_REFERENCE)
        End Get
        Set(ByVal Value As String)
            m_UPLOAD_REFERENCE = EncodeStringToWeb(Value)
        End Set
    End Property


End Class
