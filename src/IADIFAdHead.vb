''' <summary>
''' Holds three upload values: partner, provider and upload reference. Each is kept only in the form
''' returned by Utility_ADS_GENERAL.EncodeStringToWeb, so the getters hand back that encoded text,
''' never the raw input that was assigned.
''' </summary>
Public Class IADIFAdHead
    Private m_PARTNER As String
    Private m_PROVIDER As String
    Private m_UPLOAD_REFERENCE As String
    

    Property PARTNER() As String
        Get
            Return (Me.m_PARTNER)
        End Get
        Set(ByVal Value As String)
            Me.m_PARTNER = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property PROVIDER() As String
        Get
            Return (Me.m_PROVIDER)
        End Get
        Set(ByVal Value As String)
            Me.m_PROVIDER = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property UPLOAD_REFERENCE() As String
        Get
            Return (Me.m_UPLOAD_REFERENCE)
        End Get
        Set(ByVal Value As String)
            Me.m_UPLOAD_REFERENCE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    
End Class
