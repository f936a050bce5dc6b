''' <summary>
''' Snapshot of open tabs and window geometry written by auto-save.
''' </summary>
Public Class AutoSaveParams
    Public tabs As New Collections.ObjectModel.Collection(Of SavedTab)
    Public windowParams As New WindowParams
End Class
