''' <summary>
''' Pairs an ad identifier with a status; both are plain strings returned exactly as assigned, with
''' no lookup or encoding applied.
''' </summary>
Public Class OBJ_AUTODB_STOP
    Private mIdAd As String
    Public Property IdAd() As String
        Get
            Return mIdAd
        End Get
        Set(ByVal Value As String)
            mIdAd = Value
        End Set
    End Property

    Private mStatus As String
    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal Value As String)
            mStatus = Value
        End Set
    End Property

End Class
