''' <summary>
''' Carries an ad identifier and a status as two plain strings. Both are stored and returned
''' unchanged, with no behaviour beyond get and set.
''' </summary>
Public Class OBJ_AUTODB_SOLD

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
