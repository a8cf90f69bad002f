''' <summary>
''' Groups string, integer and boolean fields, all public with empty, zero or false defaults; the
''' empty constructor leaves them at those values, so callers set them directly.
''' </summary>
Public Class Ad

    Public s_strOrderNum As String = ""
    Public s_strWebNum As String = ""
    Public s_intBilID As Integer = 0
    Public s_bUploadImages As Boolean = False
    Public s_bIsNewAd As Boolean = False
    Public s_bIsUpdateAd As Boolean = False
    Public s_bIsStopAd As Boolean = False
    Public s_bIsSoldAd As Boolean = False
    Public s_strResultFileName As String = ""
    Public s_strImageResultFileName As String = ""

    Sub New()

    End Sub

End Class
