''' <summary>
''' Tab index plus scroll offsets captured for a scroll-position change.
''' </summary>
Public Class NewScrollBarsPositionsParam
    Public index As Integer
    Public ScrollX As Integer
    Public ScrollY As Integer
End Class


Public Class NewUrlParam
    Public index As Integer
    Public newUrl As String
End Class
