''' <summary>
''' Tab index and new zoom factor for a zoom change.
''' </summary>
Public Class NewZoomParam
    Public index As Integer
    Public zoom As Double
End Class
